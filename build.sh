#!/usr/bin/env bash
# Builds everything: the HTTPMailLib stand-in (gcc) into stubs/HTTPMailLib/bin, and both
# applications, with the CylaTia.Administration replacement, into their bin/ folders.
set -eu
cd "$(dirname "$0")"
mkdir -p stubs/HTTPMailLib/bin
gcc -shared -fPIC -O2 -Wall -o stubs/HTTPMailLib/bin/HTTPMailLib.DLL stubs/HTTPMailLib/HTTPMailLib.c -lpthread
dotnet build -nologo -v quiet FenlaRex/src/FenlaRex.vbproj
