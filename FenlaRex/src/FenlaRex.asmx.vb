Imports System.Web.Services
''' <summary>
''' Exposes Domain records as SOAP web methods. Each method builds a new backing Domain object and
''' copies the caller's arguments into its properties. It then returns the Long code from that
''' object's matching call. The only field of this class is the designer's components container, so
''' no request data is kept between calls.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/FenlaRex/Domain")> _
Public Class Domain
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    ''' <summary>
    ''' Runs once per service instance. Its only setup is creating the components container in
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' components is disposed only when disposing is True, that is, on an explicit Dispose. The
    ''' base WebService cleanup at the end runs in both cases.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Returns the backing AddDomain code when the domain is not found first. When GetDomain
    ''' reports 1, the body is skipped and the function returns the Long default of 0 without
    ''' creating anything.
    ''' </summary>
    <WebMethod(description:="Add a new Domain. A Status value of 1 will enable the Domain, while a Status value of 0 will disable it. RedirectionStatus value of 1 will enable Domain Redirection, whilst 0 will disable it. Returns 1 if the Domain was added successfully, otherwise returns 0 if the Domain already exists.")> Public Function AddDomain( _
     ByVal AccountName As String, _
     ByVal DomainName As String, _
     ByVal Status As Long, _
     ByVal RedirectionHosts As String, _
     ByVal RedirectionStatus As Long) As Long

        Dim oDomain As New CylaTia.Administration.Domain


        ' The existence check runs a separate lookup through GetDomain with its own object. Any
        ' result other than 1 is treated as absent and the add proceeds.
        If GetDomain(AccountName, DomainName) <> 1 Then

            oDomain.AccountName = AccountName
            oDomain.DomainName = DomainName

            ' Status is clamped to 0 or 1. An out-of-range value such as 5 or -1 becomes 0, which
            ' stores a disabled domain instead of rejecting the call.
            If Status < 0 Or Status > 1 Then
                oDomain.Status = 0
            Else
                oDomain.Status = Status
            End If

            oDomain.DomainRedirectionHosts = RedirectionHosts
            ' RedirectionStatus is passed through without the 0/1 check that is applied to Status.
            oDomain.DomainRedirectionStatus = RedirectionStatus

            AddDomain = oDomain.AddDomain()
        End If

        oDomain = Nothing

    End Function

    ''' <summary>
    ''' Serves only as an existence check. The object filled by GetDomainObjectProperties is
    ''' discarded, and only its return code is passed back.
    ''' </summary>
    <WebMethod(description:="Get an existing Domain. Returns 1 if the Domain exists, otherwise returns 0.")> Public Function GetDomain( _
     ByVal AccountName As String, _
     ByVal DomainName As String) As Long

        Dim oDomain As CylaTia.Administration.Domain = Nothing
        Return GetDomainObjectProperties(AccountName, DomainName, oDomain)

    End Function

    ''' <summary>
    ''' Pages through matches. Top is the number of matches to skip and MaxLength is the page size,
    ''' with -1 meaning no limit. A result of 2 means a further match beyond the page was found.
    ''' ObjectList is assigned only when FindFirstDomain returns 1; otherwise it keeps whatever the
    ''' caller passed in.
    ''' </summary>
    <WebMethod(description:="Returns a list of Domain Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> Public Function ListDomain( _
      ByRef ObjectList As CylaTia.Administration.Domain(), _
      ByVal AccountName As String, _
      ByVal DomainName As String, _
      ByVal Status As Long, _
      ByVal DomainRedirectionHosts As String, _
      ByVal DomainRedirectionStatus As Long, _
      ByVal MailAddress As String, _
      ByVal Top As Long, _
      ByVal MaxLength As Long) As Long

        ' Cnt counts every match seen so far, including the skipped ones, so it is compared
        ' against Top and Top + MaxLength.
        Dim Cnt As Long
        Dim oResult As Long = 0
        Dim olist As New System.Collections.Generic.List(Of CylaTia.Administration.Domain)
        Dim oDomain As CylaTia.Administration.Domain

        oDomain = New CylaTia.Administration.Domain()

        ' These properties are the search criteria on the object that FindFirstDomain and
        ' FindNextDomain are called on.
        oDomain.AccountName = AccountName
        oDomain.DomainName = DomainName
        oDomain.Status = Status
        oDomain.DomainRedirectionHosts = DomainRedirectionHosts
        oDomain.DomainRedirectionStatus = DomainRedirectionStatus

        Cnt = 0


        ' Any return other than 1 leaves oResult at 0 and skips the loop. A search with no matches
        ' and a failed search therefore both give 0.
        If 1 = oDomain.FindFirstDomain Then

            oResult = 1
            Do
                Cnt = Cnt + 1
                ' With Top 10 and MaxLength 5, matches 1 to 10 are skipped and 11 to 15 are kept.
                ' Match 16 then stops the loop with result 2. If exactly 15 matches exist,
                ' FindNextDomain fails first and the result stays 1.
                If MaxLength <> -1 And Cnt > Top + MaxLength Then
                    oResult = 2
                    Exit Do
                End If

                ' A clone is stored because oDomain itself is reused for every following search.
                If Cnt > Top Then
                    olist.Add(oDomain.Clone())
                End If

                ' The clone has already captured this match, so restoring the caller's criteria
                ' here leaves listed items untouched. FindNextDomain then runs with the original
                ' filter values on the object.
                oDomain.AccountName = AccountName
                oDomain.DomainName = DomainName
                oDomain.Status = Status
                oDomain.DomainRedirectionHosts = DomainRedirectionHosts
                oDomain.DomainRedirectionStatus = DomainRedirectionStatus

            Loop While 1 = oDomain.FindNextDomain

            ' The array can be empty even with result 1 or 2. For example, Top may be at least the
            ' number of matches, or MaxLength may be 0, in which case the first unskipped match
            ' gives 2 at once.
            ObjectList = olist.ToArray()

        End If

        Return oResult

    End Function

    ''' <summary>
    ''' The lookup key is AccountName plus DomainName. Status and DomainRedirectionStatus are set to
    ''' -1 and the hosts to empty before the backing GetDomain call. ObjectProperties is always
    ''' replaced, so a value passed in by the caller is never read.
    ''' </summary>
    <WebMethod(description:="Get the properties of an existing Domain. Returns 1 if the Domain exists, otherwise returns 0.")> Public Function GetDomainObjectProperties( _
      ByVal AccountName As String, _
      ByVal DomainName As String, _
      ByRef ObjectProperties As CylaTia.Administration.Domain) As Long

        ObjectProperties = New CylaTia.Administration.Domain()

        ObjectProperties.AccountName = AccountName
        ObjectProperties.DomainName = DomainName
        ObjectProperties.Status = -1
        ObjectProperties.DomainRedirectionHosts = ""
        ObjectProperties.DomainRedirectionStatus = -1

        Return ObjectProperties.GetDomain()
    End Function

    ''' <summary>
    ''' The existing domain is identified only by AccountName and DomainName, and every new value,
    ''' including a new account, goes to the backing EditDomain call. No GetDomain pre-check is made
    ''' here, so a missing domain shows up only in that call's return code.
    ''' </summary>
    <WebMethod(description:="Edit an existing Domain. Returns 1 if Domain successfully updated, otherwise returns 0.")> Public Function EditDomain( _
     ByVal AccountName As String, _
     ByVal DomainName As String, _
     ByVal NewDomainName As String, _
     ByVal NewStatus As Long, _
     ByVal NewRedirectionStatus As Long, _
     ByVal NewRedirectionHosts As String, _
     ByVal NewAccountName As String) As Long

        Dim oDomain As New CylaTia.Administration.Domain

        oDomain.AccountName = AccountName
        oDomain.DomainName = DomainName
        oDomain.Status = -1
        oDomain.DomainRedirectionHosts = ""
        oDomain.DomainRedirectionStatus = -1

        ' Uses the same clamp as AddDomain, so a NewStatus of 2 becomes 0. NewRedirectionStatus is
        ' passed unchecked.
        If NewStatus < 0 Or NewStatus > 1 Then
            NewStatus = 0
        End If

        EditDomain = oDomain.EditDomain(NewDomainName, NewStatus, NewRedirectionStatus, NewRedirectionHosts, NewAccountName)

        oDomain = Nothing
    End Function

    ''' <summary>
    ''' Removes through the backing RemoveDomain with no prior existence check, so a 0 for a missing
    ''' domain comes from that call.
    ''' </summary>
    <WebMethod(description:="Remove an existing Domain. Returns 1 if the Domain was successfully removed, otherwise returns 0.")> Public Function RemoveDomain( _
     ByVal AccountName As String, _
     ByVal DomainName As String) As Long

        Dim oDomain As New CylaTia.Administration.Domain

        oDomain.AccountName = AccountName
        oDomain.DomainName = DomainName
        oDomain.Status = -1
        oDomain.DomainRedirectionHosts = ""
        oDomain.DomainRedirectionStatus = -1

        RemoveDomain = oDomain.RemoveDomain()
        oDomain = Nothing

    End Function
End Class
''' <summary>
''' Exposes Group records as web methods in the same pattern as Domain, keyed by Postoffice and
''' GroupName.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://cylatia.com/FenlaRex/Group")> _
Public Class Group
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Follows the same disposal order as the other services: owned components first, then the base
    ''' class.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' The status is clamped to 0 or 1, and the recipient address is always derived from the key,
    ''' so the caller cannot set it.
    ''' </summary>
    <WebMethod(description:="Add a new Group. Returns 1 if the Group was successfully added, otherwise returns 0.")> Public Function AddGroup( _
  ByVal Postoffice As String, _
  ByVal GroupName As String, _
  ByVal GroupStatus As Long) As Long

        Dim oGroup As New CylaTia.Administration.Group

        oGroup.Postoffice = Postoffice
        oGroup.GroupName = GroupName

        If GroupStatus < 0 Or GroupStatus > 1 Then
            oGroup.GroupStatus = 0
        Else
            oGroup.GroupStatus = GroupStatus
        End If

        ' For Postoffice "main" and GroupName "sales" this gives "[SF:main/sales]".
        oGroup.RecipientAddress = "[SF:" & Postoffice & "/" & GroupName & "]"

        AddGroup = oGroup.AddGroup()

        oGroup = Nothing

    End Function

    ''' <summary>
    ''' Serves only as an existence check. The object filled by GetGroupObjectProperties is dropped,
    ''' and only its code is returned.
    ''' </summary>
    <WebMethod(description:="Get an existing Group. Returns 1 if the Group exists, otherwise returns 0.")> Public Function GetGroup( _
     ByVal Postoffice As String, _
     ByVal GroupName As String) As Long

        Dim oGroup As CylaTia.Administration.Group = Nothing
        Return GetGroupObjectProperties(Postoffice, GroupName, oGroup)

    End Function

    ''' <summary>
    ''' ObjectProperties is replaced by a new Group keyed on Postoffice and GroupName. GroupStatus
    ''' is set to -1 and RecipientAddress to empty before the backing GetGroup call.
    ''' </summary>
    <WebMethod(description:="Retrieves the Properties of an existing List. Returns 1 if the list exists, otherwise returns 0.")> Public Function GetGroupObjectProperties( _
     ByVal Postoffice As String, _
     ByVal GroupName As String, _
     ByRef ObjectProperties As CylaTia.Administration.Group) As Long

        ObjectProperties = New CylaTia.Administration.Group()

        ObjectProperties.Postoffice = Postoffice
        ObjectProperties.GroupName = GroupName
        ObjectProperties.GroupStatus = -1
        ObjectProperties.RecipientAddress = ""

        Return ObjectProperties.GetGroup()
    End Function

    ''' <summary>
    ''' Uses the same paging scheme as ListDomain: Top matches are skipped, up to MaxLength are
    ''' returned (-1 for no limit), and 2 signals that a further match exists. Only Postoffice and
    ''' GroupName can be used as criteria.
    ''' </summary>
    <WebMethod(description:="Returns a list of List Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> Public Function GroupList(ByRef ObjectList() As CylaTia.Administration.Group, _
    ByVal Postoffice As String, _
     ByVal GroupName As String, _
     ByVal Top As Long, _
     ByVal MaxLength As Long) As Long

        Dim Cnt As Long
        Dim oResult As Long = 0
        Dim olist As New System.Collections.Generic.List(Of CylaTia.Administration.Group)
        Dim oGroup As CylaTia.Administration.Group

        oGroup = New CylaTia.Administration.Group

        oGroup.Postoffice = Postoffice
        oGroup.GroupName = GroupName
        oGroup.GroupStatus = -1
        oGroup.RecipientAddress = ""

        Cnt = 0


        If 1 = oGroup.FindFirstGroup Then

            oResult = 1

            Do
                Cnt = Cnt + 1
                ' With Top 0, MaxLength 3 and five matches, matches 1 to 3 are kept and match 4
                ' ends the loop with 2.
                If MaxLength <> -1 And Cnt > Top + MaxLength Then
                    oResult = 2
                    Exit Do
                End If

                If Cnt > Top Then
                    olist.Add(oGroup.Clone())
                End If

                ' Puts the criteria back on the reused object after cloning, so FindNextGroup
                ' continues with the caller's Postoffice and GroupName.
                oGroup.Postoffice = Postoffice
                oGroup.GroupName = GroupName
                oGroup.GroupStatus = -1
                oGroup.RecipientAddress = ""

            Loop While 1 = oGroup.FindNextGroup

            ObjectList = olist.ToArray()

        End If

        Return oResult

    End Function

    ''' <summary>
    ''' The GetGroup pre-check uses its own object. When it is not 1, the backing RemoveGroup is
    ''' never called and the function returns the Long default 0.
    ''' </summary>
    <WebMethod(description:="Remove an existing Group. Returns 1 if the Group was successfully removed, otherwise returns 0 if the Group doesn't exist.")> Public Function RemoveGroup( _
     ByVal Postoffice As String, _
     ByVal GroupName As String) As Long

        Dim oGroup As New CylaTia.Administration.Group

        oGroup.Postoffice = Postoffice
        oGroup.GroupName = GroupName
        oGroup.GroupStatus = -1
        oGroup.RecipientAddress = ""

        If GetGroup(Postoffice, GroupName) = 1 Then
            RemoveGroup = oGroup.RemoveGroup()
        End If
        oGroup = Nothing

    End Function

    ''' <summary>
    ''' No existence check is made, and unlike AddGroup, NewGroupStatus is not clamped.
    ''' </summary>
    <WebMethod(description:="Update an existing Group.")> Public Function EditGroup( _
                ByVal Postoffice As String, _
                ByVal GroupName As String, _
                ByVal NewGroupName As String, _
            ByVal NewGroupStatus As Long) As Long

        Dim oGroup As New CylaTia.Administration.Group

        oGroup.Postoffice = Postoffice
        oGroup.GroupName = GroupName
        oGroup.GroupStatus = -1
        oGroup.RecipientAddress = ""


        ' The address sent is rebuilt from the current Postoffice and NewGroupName. For Postoffice
        ' "main" and NewGroupName "ops" it is "[SF:main/ops]".
        EditGroup = oGroup.EditGroup("[SF:" & Postoffice & "/" & NewGroupName & "]", Postoffice, NewGroupName, 1, NewGroupStatus)

        oGroup = Nothing

    End Function


End Class
''' <summary>
''' Exposes Directory entries in the same pattern. The caller's PostOffice is stored in the backing
''' object's Account property.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://cylatia.com/FenlaRex/Directory")> _
Public Class Directory
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' New entries always get EntryType 1 and empty DirectoryEntryID and DirectoryLocatorID. The
    ''' caller supplies only PostOffice, DisplayName and MailAddress.
    ''' </summary>
    <WebMethod(description:="Add a new Directory entry. Returns 1 if the Directory was successfully added, otherwise returns 0 if it already exists.")> Public Function AddDirectory( _
            ByVal PostOffice As String, _
            ByVal DisplayName As String, _
            ByVal MailAddress As String) As Long

        Dim oDirectory As New CylaTia.Administration.Directory

        oDirectory.Account = PostOffice
        oDirectory.DisplayName = DisplayName
        oDirectory.DirectoryEntryID = ""
        oDirectory.DirectoryLocatorID = ""
        oDirectory.EntryType = 1
        oDirectory.MailAddress = MailAddress

        AddDirectory = oDirectory.AddDirectory()

        oDirectory = Nothing

    End Function

    ''' <summary>
    ''' Looks an entry up by PostOffice and DirectoryEntryID and returns only the 1 or 0 code,
    ''' dropping the filled object.
    ''' </summary>
    <WebMethod(description:="Retrieve an existing Directory entry. Returns 1 if the Directory exists, otherwise returns 0.")> Public Function GetDirectory(ByVal PostOffice As String, _
    ByVal DirectoryEntryID As String) As Long

        Dim oDirectory As CylaTia.Administration.Directory = Nothing
        Return GetDirectoryObjectProperties(PostOffice, DirectoryEntryID, oDirectory)

    End Function

    ''' <summary>
    ''' Uses the same Top and MaxLength paging as ListDomain. All six filter values are copied onto
    ''' the object before the first search and restored after each match.
    ''' </summary>
    <WebMethod(description:="Returns a list of Directory Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> Public Function ListDirectory( _
   ByRef ObjectList As CylaTia.Administration.Directory(), _
   ByVal Postoffice As String, _
   ByVal DisplayName As String, _
   ByVal DirectoryEntryID As String, _
   ByVal DirectoryLocatorID As String, _
   ByVal EntryType As Long, _
   ByVal MailAddress As String, _
   ByVal Top As Long, _
   ByVal MaxLength As Long) As Long

        Dim Cnt As Long
        Dim oResult As Long = 0
        Dim olist As New System.Collections.Generic.List(Of CylaTia.Administration.Directory)
        Dim oDirectory As CylaTia.Administration.Directory

        oDirectory = New CylaTia.Administration.Directory

        oDirectory.Account = Postoffice
        oDirectory.DisplayName = DisplayName
        oDirectory.DirectoryEntryID = DirectoryEntryID
        oDirectory.DirectoryLocatorID = DirectoryLocatorID
        oDirectory.EntryType = EntryType
        oDirectory.MailAddress = MailAddress

        Cnt = 0


        If 1 = oDirectory.FindFirstDirectory Then

            oResult = 1

            Do
                Cnt = Cnt + 1
                ' With Top 2 and MaxLength -1, matches 1 and 2 are skipped and every later match
                ' is listed. The result is then 1 once FindNextDirectory stops returning 1.
                If MaxLength <> -1 And Cnt > Top + MaxLength Then
                    oResult = 2
                    Exit Do
                End If

                If Cnt > Top Then
                    olist.Add(oDirectory.Clone())
                End If

                ' Runs after the clone, so the listed copy keeps the match while FindNextDirectory
                ' sees the caller's filter again.
                oDirectory.Account = Postoffice
                oDirectory.DisplayName = DisplayName
                oDirectory.DirectoryEntryID = DirectoryEntryID
                oDirectory.DirectoryLocatorID = DirectoryLocatorID
                oDirectory.EntryType = EntryType
                oDirectory.MailAddress = MailAddress

            Loop While 1 = oDirectory.FindNextDirectory

            ObjectList = olist.ToArray()

        End If

        Return oResult

    End Function

    ''' <summary>
    ''' ObjectProperties is replaced by a new entry keyed on PostOffice and DirectoryEntryID. The
    ''' text fields are emptied and EntryType is set to -1 before the backing GetDirectory call.
    ''' </summary>
    <WebMethod(description:="Get the properties of an existing Directory Entry. Returns 1 if the Directory Entry exists, otherwise returns 0.")> Public Function GetDirectoryObjectProperties( _
        ByVal PostOffice As String, _
        ByVal DirectoryEntryID As String, _
        ByRef ObjectProperties As CylaTia.Administration.Directory) As Long

        ObjectProperties = New CylaTia.Administration.Directory()

        ObjectProperties.Account = PostOffice
        ObjectProperties.DirectoryEntryID = DirectoryEntryID
        ObjectProperties.DisplayName = ""
        ObjectProperties.DirectoryLocatorID = ""
        ObjectProperties.EntryType = -1
        ObjectProperties.MailAddress = ""

        Return ObjectProperties.GetDirectory()
    End Function

    ''' <summary>
    ''' PostOffice, MailAddress and DirectoryEntryID are all set on the object sent to
    ''' RemoveDirectory. No existence check precedes the backing call.
    ''' </summary>
    <WebMethod(description:="Remove an existing Directory entry. Returns 1 if the Directory was successfully removed, otherwise returns 0.")> Public Function RemoveDirectory(ByVal PostOffice As String, ByVal MailAddress As String, ByVal DirectoryEntryID As String) As Long

        Dim oDirectory As New CylaTia.Administration.Directory

        oDirectory.Account = PostOffice
        oDirectory.MailAddress = MailAddress
        oDirectory.DirectoryEntryID = DirectoryEntryID
        oDirectory.DisplayName = ""
        oDirectory.EntryType = -1
        oDirectory.DirectoryLocatorID = ""

        RemoveDirectory = oDirectory.RemoveDirectory()
        oDirectory = Nothing


    End Function

    ''' <summary>
    ''' The current entry is given by PostOffice and DirectoryEntryID, with the other text fields
    ''' emptied. Every New value, including NewEntryType as a String, goes to the backing
    ''' EditDirectory unchecked.
    ''' </summary>
    <WebMethod(description:="Update an existing Directory entry. Returns 1 if the Directory was successfully updated, otherwise returns 0.")> Public Function EditDirectory( _
   ByVal PostOffice As String, _
   ByVal DirectoryEntryID As String, _
   ByVal NewDirectoryEntryID As String, _
   ByVal NewEntryType As String, _
   ByVal NewDirectoryLocatorID As String, _
   ByVal NewPostOffice As String, _
   ByVal NewMailAddress As String, _
   ByVal NewDisplayName As String) As Long


        Dim oDirectory As New CylaTia.Administration.Directory

        ' Set Properties
        oDirectory.Account = PostOffice
        oDirectory.DirectoryEntryID = DirectoryEntryID
        oDirectory.MailAddress = ""
        oDirectory.DisplayName = ""
        oDirectory.DirectoryLocatorID = ""
        oDirectory.MailAddress = ""

        EditDirectory = oDirectory.EditDirectory(NewDirectoryEntryID, NewEntryType, NewDirectoryLocatorID, NewPostOffice, NewMailAddress, NewDisplayName)

        oDirectory = Nothing

    End Function

End Class
''' <summary>
''' Exposes AddressMap records in the same pattern. Every method here that sets Scope normalizes it
''' the same way before use.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://cylatia.com/FenlaRex/AddressMap")> _
Public Class AddressMap
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Only Scope is normalized here; Status is passed through unchecked. Returns the backing
    ''' AddAddressMap code.
    ''' </summary>
    <WebMethod(description:="Add an Address Map.")> Public Function AddAddressMap( _
                            ByVal AccountName As String, _
                            ByVal SourceAddress As String, _
                            ByVal DestinationAddress As String, _
                            ByVal Scope As String, _
                            ByVal Status As Long) As Long

        Dim oAddressMap As New CylaTia.Administration.AddressMap

        oAddressMap.Account = AccountName
        oAddressMap.SourceAddress = SourceAddress
        oAddressMap.DestinationAddress = DestinationAddress

        Try
            ' A numeric string outside 0 to 2 becomes "0", for example "5" or "-1". "1.6" passes
            ' IsNumeric, CLng rounds it to 2, and it is kept as "1.6". A non-numeric string such
            ' as "abc" skips the check and is kept unchanged.
            If IsNumeric(Scope) Then
                If CLng(Scope) < 0 Or CLng(Scope) > 2 Then
                    Scope = "0"
                End If
            End If
        Catch ex As Exception
            ' Reached when CLng throws. For example, "1e30" passes IsNumeric but overflows a Long,
            ' so Scope falls back to "0".
            Scope = "0"
        End Try

        oAddressMap.Scope = Scope
        oAddressMap.Status = Status

        AddAddressMap = oAddressMap.AddAddressMap()

        oAddressMap = Nothing

    End Function

    <WebMethod(description:="Retrieve an existing Address Map. Returns 1 if the Address Map exists, otherwise returns 0.")> Public Function GetAddressMap(ByVal AccountName As String, _
    ByVal SourceAddress As String, _
    ByVal Scope As String, _
    ByVal Status As Long) As Long

        Dim oaddressmap As CylaTia.Administration.AddressMap = Nothing
        ' An empty DestinationAddress is sent, so the lookup receives only AccountName,
        ' SourceAddress, Scope and Status.
        GetAddressMap = GetAddressMapObjectProperties(AccountName, SourceAddress, "", Scope, Status, oaddressmap)

    End Function

    ''' <summary>
    ''' Uses the same paging scheme as ListDomain. Scope is normalized once before
    ''' FindFirstAddressMap and reapplied with the other criteria after each match.
    ''' </summary>
    <WebMethod(description:="Returns a list of Address Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> Public Function ListAddressMap(ByRef ObjectList() As CylaTia.Administration.AddressMap, _
    ByVal AccountName As String, _
    ByVal SourceAddress As String, _
    ByVal DestinationAddress As String, _
    ByVal Scope As String, _
    ByVal Status As Long, _
    ByVal Top As Long, _
    ByVal MaxLength As Long) As Long


        Dim Cnt As Long
        Dim oResult As Long = 0
        Dim olist As New System.Collections.Generic.List(Of CylaTia.Administration.AddressMap)
        Dim oaddressmap As CylaTia.Administration.AddressMap

        oaddressmap = New CylaTia.Administration.AddressMap()

        oaddressmap.Account = AccountName
        oaddressmap.SourceAddress = SourceAddress
        oaddressmap.DestinationAddress = DestinationAddress

        Try
            If IsNumeric(Scope) Then
                If CLng(Scope) < 0 Or CLng(Scope) > 2 Then
                    Scope = "0"
                End If
            End If
        Catch ex As Exception
            Scope = "0"
        End Try

        oaddressmap.Scope = Scope
        oaddressmap.Status = Status

        Cnt = 0


        If 1 = oaddressmap.FindFirstAddressMap Then

            oResult = 1

            Do
                Cnt = Cnt + 1
                ' With Top 4, MaxLength 2 and three matches, all three are skipped and
                ' FindNextAddressMap ends the loop. The result is 1 with an empty array.
                If MaxLength <> -1 And Cnt > Top + MaxLength Then
                    oResult = 2
                    Exit Do
                End If

                If Cnt > Top Then
                    olist.Add(oaddressmap.Clone())
                End If

                oaddressmap.Account = AccountName
                oaddressmap.SourceAddress = SourceAddress
                oaddressmap.DestinationAddress = DestinationAddress

                Try
                    ' Scope was already normalized before the search, so this repeat leaves it
                    ' unchanged and only puts the same value back on the reused object.
                    If IsNumeric(Scope) Then
                        If CLng(Scope) < 0 Or CLng(Scope) > 2 Then
                            Scope = "0"
                        End If
                    End If
                Catch ex As Exception
                    Scope = "0"
                End Try

                oaddressmap.Scope = Scope
                oaddressmap.Status = Status

            Loop While 1 = oaddressmap.FindNextAddressMap

            ObjectList = olist.ToArray()

        End If

        Return oResult

    End Function

    ''' <summary>
    ''' ObjectProperties is replaced by a new AddressMap carrying all five criteria, with Scope
    ''' normalized the same way before the backing GetAddressMap call.
    ''' </summary>
    <WebMethod(description:="Retrieves the properties of an existing Address Map. Returns 1 if the Address Map exists, otherwise returns 0.")> Public Function GetAddressMapObjectProperties( _
            ByVal AccountName As String, _
            ByVal SourceAddress As String, _
            ByVal DestinationAddress As String, _
            ByVal Scope As String, _
            ByVal Status As Long, _
            ByRef ObjectProperties As CylaTia.Administration.AddressMap) As Long

        ObjectProperties = New CylaTia.Administration.AddressMap()

        ObjectProperties.Account = AccountName
        ObjectProperties.SourceAddress = SourceAddress
        ObjectProperties.DestinationAddress = DestinationAddress

        Try
            If IsNumeric(Scope) Then
                If CLng(Scope) < 0 Or CLng(Scope) > 2 Then
                    Scope = "0"
                End If
            End If
        Catch ex As Exception
            Scope = "0"
        End Try

        ObjectProperties.Scope = Scope
        ObjectProperties.Status = Status

        Return ObjectProperties.GetAddressMap()
    End Function

    ''' <summary>
    ''' The normalized Scope and Status feed both the GetAddressMap pre-check and the removal. When
    ''' the pre-check is not 1, the function returns the Long default 0.
    ''' </summary>
    <WebMethod(description:="Remove an existing Address Map. Returns 1 if the Address Map was successfully removed, otherwise returns 0 if it doesn't exist.")> Public Function RemoveAddressMap( _
            ByVal AccountName As String, _
            ByVal SourceAddress As String, _
            ByVal DestinationAddress As String, _
            ByVal Scope As String, _
            ByVal Status As Long) As Long

        Dim oAddressMap As New CylaTia.Administration.AddressMap

        oAddressMap.Account = AccountName
        oAddressMap.SourceAddress = SourceAddress
        oAddressMap.DestinationAddress = DestinationAddress

        Try
            If IsNumeric(Scope) Then
                If CLng(Scope) < 0 Or CLng(Scope) > 2 Then
                    Scope = "0"
                End If
            End If
        Catch ex As Exception
            Scope = "0"
        End Try

        oAddressMap.Scope = Scope
        oAddressMap.Status = Status

        ' The pre-check builds its own object and sends an empty DestinationAddress, while the
        ' removal object carries the caller's DestinationAddress.
        If GetAddressMap(AccountName, SourceAddress, Scope, Status) = 1 Then
            RemoveAddressMap = oAddressMap.RemoveAddressMap(False)
        End If
        oAddressMap = Nothing

    End Function

    ''' <summary>
    ''' The old values locate the map through the GetAddressMap pre-check, and a missing map returns
    ''' 0. The New values, including NewScope, go to the backing EditAddressMap without the Scope
    ''' normalization applied to Scope.
    ''' </summary>
    <WebMethod(description:="Update an existing Address Map. Returns 1 if the Address Map was successfully updated, otherwise returns 0 if it doesn't exist.")> Public Function EditAddressMap( _
            ByVal AccountName As String, _
            ByVal SourceAddress As String, _
            ByVal DestinationAddress As String, _
            ByVal Scope As String, _
            ByVal Status As Long, _
            ByVal NewAccountName As String, _
            ByVal NewSourceAddress As String, _
            ByVal NewDestinationAddress As String, _
            ByVal NewScope As String, _
            ByVal NewStatus As Long) As Long

        Dim oAddressMap As New CylaTia.Administration.AddressMap

        oAddressMap.Account = AccountName
        oAddressMap.SourceAddress = SourceAddress
        oAddressMap.DestinationAddress = DestinationAddress

        Try
            If IsNumeric(Scope) Then
                If CLng(Scope) < 0 Or CLng(Scope) > 2 Then
                    Scope = "0"
                End If
            End If
        Catch ex As Exception
            Scope = "0"
        End Try

        oAddressMap.Scope = Scope
        oAddressMap.Status = Status

        If GetAddressMap(AccountName, SourceAddress, Scope, Status) = 1 Then
            EditAddressMap = oAddressMap.EditAddressMap(NewAccountName, NewSourceAddress, NewDestinationAddress, NewScope, NewStatus)
        End If
        oAddressMap = Nothing
    End Function


End Class
