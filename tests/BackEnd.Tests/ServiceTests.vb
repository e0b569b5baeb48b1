Imports Xunit

' The web services, each called over SOAP through the started back end.
<Collection("Back end")>
Public Class ServiceTests
    ''' <summary>
    ''' Tests share one back end and store; each works under its own post office or account name
    ''' (grp, dir, map and so on), so objects made by one test stay apart from another's.
    ''' </summary>
    Private ReadOnly B As BackEnd

    Public Sub New(ByVal B As BackEnd)
        Me.B = B
    End Sub

    ' A list of two, paged: all of it for MaxLength -1, the first alone and 2 (a partial list) for
    ' MaxLength 1, and the second alone from Top 1.
    Private Sub PagesOfTwo(ByVal Service As String, ByVal Method As String, ByVal ParamArray Filter() As Object)
        ' Top and MaxLength are appended after the filter pairs, so each call is the filter plus
        ' paging, with Top counted from 0.
        Dim Page = Function(Top As Integer, MaxLength As Integer) B.Soap(Service, Method, Filter.Concat(New Object() {"Top", Top, "MaxLength", MaxLength}).ToArray())
        ' MaxLength -1 gives the whole list, which must hold exactly two objects.
        Dim All = Page(0, -1).Items
        Assert.Equal(2, All.Count)
        Dim First = Page(0, 1)
        Assert.Equal("2", First.Result)
        ' Items are compared as whole XML, so every field of the page's one object must match the
        ' full list's first.
        Assert.Equal(All(0).ToString(), First.Items.Single().ToString())
        ' Top 1 skips the first object, leaving the second as the only item.
        Assert.Equal(All(1).ToString(), Page(1, 1).Items.Single().ToString())
    End Sub

    <Fact>
    Public Sub Domains()
        Assert.Equal("1", B.Soap("FenlaRex", "AddDomain", "AccountName", "acme", "DomainName", "acme.com", "Status", 1, "RedirectionHosts", "", "RedirectionStatus", 0).Result)
        ' Status 5 is accepted here, but it is read back below as 0.
        Assert.Equal("1", B.Soap("FenlaRex", "AddDomain", "AccountName", "acme", "DomainName", "acme.org", "Status", 5, "RedirectionHosts", "mx.acme.org", "RedirectionStatus", 1).Result)
        ' Adding acme.com a second time answers 0, so a duplicate is refused.
        Assert.Equal("0", B.Soap("FenlaRex", "AddDomain", "AccountName", "acme", "DomainName", "acme.com", "Status", 1, "RedirectionHosts", "", "RedirectionStatus", 0).Result)
        Dim Got = B.Soap("FenlaRex", "GetDomainObjectProperties", "AccountName", "acme", "DomainName", "acme.org")
        Assert.Equal("0", Got.Field("Status"))
        Assert.Equal("mx.acme.org", Got.Field("DomainRedirectionHosts"))
        ' Both domains must be listed despite their different status, so -1 and empty filter
        ' values are expected to match anything.
        PagesOfTwo("FenlaRex", "ListDomain", "AccountName", "acme", "DomainName", "", "Status", -1, "DomainRedirectionHosts", "", "DomainRedirectionStatus", -1, "MailAddress", "")
        ' Renames acme.org to acme.net and sets status 1; (Nil) and -1 leave the other fields, so
        ' the redirection hosts stay mx.acme.org.
        Assert.Equal("1", B.Soap("FenlaRex", "EditDomain", "AccountName", "acme", "DomainName", "acme.org", "NewDomainName", "acme.net", "NewStatus", 1, "NewRedirectionStatus", -1, "NewRedirectionHosts", "(Nil)", "NewAccountName", "(Nil)").Result)
        Got = B.Soap("FenlaRex", "GetDomainObjectProperties", "AccountName", "acme", "DomainName", "acme.net")
        Assert.Equal("1", Got.Field("Status"))
        Assert.Equal("mx.acme.org", Got.Field("DomainRedirectionHosts"))
        Assert.Equal("1", B.Soap("FenlaRex", "RemoveDomain", "AccountName", "acme", "DomainName", "acme.com").Result)
        ' GetDomain answers 0 once the domain is gone.
        Assert.Equal("0", B.Soap("FenlaRex", "GetDomain", "AccountName", "acme", "DomainName", "acme.com").Result)
    End Sub

    <Fact>
    Public Sub Groups()
        Assert.Equal("1", B.Soap("Group", "AddGroup", "Postoffice", "grp", "GroupName", "sales", "GroupStatus", 1).Result)
        Assert.Equal("1", B.Soap("Group", "AddGroup", "Postoffice", "grp", "GroupName", "staff", "GroupStatus", 1).Result)
        ' The recipient address is built from the post office and the group name, as
        ' [SF:grp/sales].
        Assert.Equal("[SF:grp/sales]", B.Soap("Group", "GetGroupObjectProperties", "Postoffice", "grp", "GroupName", "sales").Field("RecipientAddress"))
        PagesOfTwo("Group", "GroupList", "Postoffice", "grp", "GroupName", "")
        ' Renaming sales to team also changes the recipient address, checked below, and sets
        ' status 0.
        Assert.Equal("1", B.Soap("Group", "EditGroup", "Postoffice", "grp", "GroupName", "sales", "NewGroupName", "team", "NewGroupStatus", 0).Result)
        Dim Got = B.Soap("Group", "GetGroupObjectProperties", "Postoffice", "grp", "GroupName", "team")
        Assert.Equal("[SF:grp/team]", Got.Field("RecipientAddress"))
        Assert.Equal("0", Got.Field("GroupStatus"))
        Assert.Equal("1", B.Soap("Group", "RemoveGroup", "Postoffice", "grp", "GroupName", "staff").Result)
        ' Removal is checked by GetGroup answering 0 for staff.
        Assert.Equal("0", B.Soap("Group", "GetGroup", "Postoffice", "grp", "GroupName", "staff").Result)
    End Sub

    ''' <summary>
    ''' Lists at most ten entries of type 1 in post office dir; AddDirectory gives no ID back, so
    ''' the test finds one here.
    ''' </summary>
    Private Function Entries() As List(Of XElement)
        Return B.Soap("Directory", "ListDirectory", "Postoffice", "dir", "DisplayName", "", "DirectoryEntryID", "", "DirectoryLocatorID", "", "EntryType", 1, "MailAddress", "", "Top", 0, "MaxLength", 10).Items
    End Function

    <Fact>
    Public Sub DirectoryEntries()
        ' AddDirectory takes PostOffice while ListDirectory takes Postoffice; parameter names
        ' become XML element names, which are case-sensitive, so each method's own spelling must
        ' be kept.
        Assert.Equal("1", B.Soap("Directory", "AddDirectory", "PostOffice", "dir", "DisplayName", "Ann", "MailAddress", "ann@dir.example").Result)
        Assert.Equal("1", B.Soap("Directory", "AddDirectory", "PostOffice", "dir", "DisplayName", "Bob", "MailAddress", "bob@dir.example").Result)
        PagesOfTwo("Directory", "ListDirectory", "Postoffice", "dir", "DisplayName", "", "DirectoryEntryID", "", "DirectoryLocatorID", "", "EntryType", 1, "MailAddress", "")
        ' Finds Ann's server-assigned ID by her mail address.
        Dim Id As String = Entries().First(Function(e) e.Field("MailAddress") = "ann@dir.example").Field("DirectoryEntryID")
        Assert.Equal("Ann", B.Soap("Directory", "GetDirectoryObjectProperties", "PostOffice", "dir", "DirectoryEntryID", Id).Field("DisplayName"))
        ' (Nil) and "-1" leave those fields as they are, so only the display name changes.
        Assert.Equal("1", B.Soap("Directory", "EditDirectory", "PostOffice", "dir", "DirectoryEntryID", Id, "NewDirectoryEntryID", "(Nil)", "NewEntryType", "-1", "NewDirectoryLocatorID", "(Nil)", "NewPostOffice", "(Nil)", "NewMailAddress", "(Nil)", "NewDisplayName", "Ann Smith").Result)
        Assert.Equal("Ann Smith", B.Soap("Directory", "GetDirectoryObjectProperties", "PostOffice", "dir", "DirectoryEntryID", Id).Field("DisplayName"))
        ' Removal names the entry by both its mail address and its ID.
        Assert.Equal("1", B.Soap("Directory", "RemoveDirectory", "PostOffice", "dir", "MailAddress", "ann@dir.example", "DirectoryEntryID", Id).Result)
        Assert.Equal("0", B.Soap("Directory", "GetDirectory", "PostOffice", "dir", "DirectoryEntryID", Id).Result)
    End Sub

    <Fact>
    Public Sub AddressMaps()
        ' Addresses take the bracketed [SMTP:...] and [SF:...] forms, and Scope is sent as the
        ' string 0.
        Assert.Equal("1", B.Soap("AddressMap", "AddAddressMap", "AccountName", "map", "SourceAddress", "[SMTP:a@map.example]", "DestinationAddress", "[SF:map/a]", "Scope", "0", "Status", 1).Result)
        Assert.Equal("1", B.Soap("AddressMap", "AddAddressMap", "AccountName", "map", "SourceAddress", "[SMTP:b@map.example]", "DestinationAddress", "[SF:map/b]", "Scope", "0", "Status", 1).Result)
        ' An empty destination and Status -1 leave the lookup to the account, source and scope.
        Assert.Equal("[SF:map/a]", B.Soap("AddressMap", "GetAddressMapObjectProperties", "AccountName", "map", "SourceAddress", "[SMTP:a@map.example]", "DestinationAddress", "", "Scope", "0", "Status", -1).Field("DestinationAddress"))
        PagesOfTwo("AddressMap", "ListAddressMap", "AccountName", "map", "SourceAddress", "", "DestinationAddress", "", "Scope", "", "Status", -1)
        ' Only the destination changes, from [SF:map/a] to [SF:map/b]; (Nil) and -1 keep the rest.
        Assert.Equal("1", B.Soap("AddressMap", "EditAddressMap", "AccountName", "map", "SourceAddress", "[SMTP:a@map.example]", "DestinationAddress", "", "Scope", "0", "Status", -1, "NewAccountName", "(Nil)", "NewSourceAddress", "(Nil)", "NewDestinationAddress", "[SF:map/b]", "NewScope", "(Nil)", "NewStatus", -1).Result)
        Assert.Equal("[SF:map/b]", B.Soap("AddressMap", "GetAddressMapObjectProperties", "AccountName", "map", "SourceAddress", "[SMTP:a@map.example]", "DestinationAddress", "", "Scope", "0", "Status", -1).Field("DestinationAddress"))
        ' Removes the map for b, so the Get below must answer 0.
        Assert.Equal("1", B.Soap("AddressMap", "RemoveAddressMap", "AccountName", "map", "SourceAddress", "[SMTP:b@map.example]", "DestinationAddress", "", "Scope", "0", "Status", -1).Result)
        Assert.Equal("0", B.Soap("AddressMap", "GetAddressMap", "AccountName", "map", "SourceAddress", "[SMTP:b@map.example]", "Scope", "0", "Status", -1).Result)
    End Sub

    <Fact>
    Public Sub GroupMembers()
        B.Soap("Group", "AddGroup", "Postoffice", "gm", "GroupName", "staff", "GroupStatus", 1)
        ' The staff group was made just above in post office gm, and members join it by address.
        Assert.Equal("1", B.Soap("GroupMember", "AddGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "ann@gm.example").Result)
        Assert.Equal("1", B.Soap("GroupMember", "AddGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "bob@gm.example").Result)
        ' A member cannot be added to a group that does not exist, so the answer is 0.
        Assert.Equal("0", B.Soap("GroupMember", "AddGroupMember", "PostOffice", "gm", "Group", "nobody", "MemberAddress", "bob@gm.example").Result)
        ' The member's Mailbox field holds the group name.
        Assert.Equal("staff", B.Soap("GroupMember", "GetGroupMemberObjectProperties", "PostOffice", "gm", "Group", "staff", "MemberAddress", "ann@gm.example").Field("Mailbox"))
        PagesOfTwo("GroupMember", "ListGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "")
        ' Changes ann's address to cat, and GetGroupMember then finds cat in the same group.
        Assert.Equal("1", B.Soap("GroupMember", "EditGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "ann@gm.example", "NewMemberAddress", "cat@gm.example", "NewPostoffice", "(Nil)", "NewGroup", "(Nil)").Result)
        Assert.Equal("1", B.Soap("GroupMember", "GetGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "cat@gm.example").Result)
        Assert.Equal("1", B.Soap("GroupMember", "RemoveGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "bob@gm.example").Result)
        ' bob is gone after removal, so GetGroupMember answers 0.
        Assert.Equal("0", B.Soap("GroupMember", "GetGroupMember", "PostOffice", "gm", "Group", "staff", "MemberAddress", "bob@gm.example").Result)
    End Sub

    ''' <summary>
    ''' Adds an open list (ListType 0, Status 1) whose moderator is mod@ and whose default address
    ''' is the list name @ the post office, and returns the call's result.
    ''' </summary>
    Private Function AddList(ByVal Postoffice As String, ByVal ListName As String) As String
        Return B.Soap("List", "AddList", "Postoffice", Postoffice, "ListName", ListName, "Description", "About " & ListName, "Status", 1, "ListType", 0, "ModeratorAddress", "mod@" & Postoffice, "DefaultAddress", ListName & "@" & Postoffice).Result
    End Function

    <Fact>
    Public Sub Lists()
        Assert.Equal("1", AddList("lst", "news"))
        Assert.Equal("1", AddList("lst", "jobs"))
        ' ListAddress reads back as the default address given in AddList, news@lst.
        Assert.Equal("news@lst", B.Soap("List", "GetListObjectProperties", "Postoffice", "lst", "ListName", "news").Field("ListAddress"))
        PagesOfTwo("List", "ListList", "Postoffice", "lst", "ListName", "")
        ' EditList sends every field; empty names, type -1 and (Nil) values leave those fields
        ' alone, so only the description and status change and the moderator stays mod@lst.
        Assert.Equal("1", B.Soap("List", "EditList", "Postoffice", "lst", "ListName", "news", "NewDescription", "Daily news", "NewAccountName", "", "NewListName", "", "NewListType", -1, "NewStatus", 0,
            "NewHeaderAnnotationStatus", 0, "NewHeaderAnnotation", "(Nil)", "NewFooterAnnotationStatus", 0, "NewFooterAnnotation", "(Nil)", "NewModeratorAddress", "(Nil)", "NewDefaultAddress", "(Nil)").Result)
        Dim Got = B.Soap("List", "GetListObjectProperties", "Postoffice", "lst", "ListName", "news")
        Assert.Equal("Daily news", Got.Field("Description"))
        Assert.Equal("0", Got.Field("ListStatus"))
        Assert.Equal("mod@lst", Got.Field("ModeratorAddress"))
        ' Unlike EditList, every value here is a real one, and the reads below check that the
        ' moderator and the type took them.
        Assert.Equal("1", B.Soap("List", "EditListFull", "Postoffice", "lst", "ListName", "news", "NewDescription", "Weekly news", "NewListType", 1, "NewStatus", 1, "NewModeratorAddress", "editor@lst", "NewDefaultAddress", "news@lst", "NewMaxMessageSize", 100).Result)
        Got = B.Soap("List", "GetListObjectProperties", "Postoffice", "lst", "ListName", "news")
        Assert.Equal("editor@lst", Got.Field("ModeratorAddress"))
        Assert.Equal("1", Got.Field("ListType"))
        Assert.Equal("1", B.Soap("List", "RemoveList", "Postoffice", "lst", "ListName", "jobs").Result)
        Assert.Equal("0", B.Soap("List", "GetList", "Postoffice", "lst", "ListName", "jobs").Result)
    End Sub

    <Fact>
    Public Sub ListHeaderAndFooter()
        ' This AddList result is not checked here, since Lists covers it.
        AddList("hdr", "news")
        Assert.Equal("1", B.Soap("List", "SetHeader", "Postoffice", "hdr", "ListName", "news", "ListHeader", "Welcome to the news").Result)
        Assert.Equal("1", B.Soap("List", "SetFooter", "Postoffice", "hdr", "ListName", "news", "ListFooter", "Unsubscribe at any time").Result)
        ' The header and footer are stored as given and read back unchanged.
        Assert.Equal("Welcome to the news", B.Soap("List", "GetHeader", "Postoffice", "hdr", "ListName", "news").Result)
        Assert.Equal("Unsubscribe at any time", B.Soap("List", "GetFooter", "Postoffice", "hdr", "ListName", "news").Result)
    End Sub

    <Fact>
    Public Sub ListMembers()
        AddList("lm", "club")
        Assert.Equal("1", B.Soap("ListMember", "AddListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "ann@lm.example").Result)
        Assert.Equal("1", B.Soap("ListMember", "AddListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "bob@lm.example").Result)
        Dim Got = B.Soap("ListMember", "GetListMemberObjectProperties", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "ann@lm.example")
        ' Status 1 and ListMemberType 0 are defaults, since AddListMember passed neither.
        Assert.Equal("1", Got.Field("Status"))
        Assert.Equal("0", Got.Field("ListMemberType"))
        ' Status -1 and ListMemberType -1 let both members through the filter.
        PagesOfTwo("ListMember", "ListListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "", "Status", -1, "ListMemberType", -1)
        Assert.Equal("1", B.Soap("ListMember", "EditListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "ann@lm.example", "NewListMemberAddress", "cat@lm.example", "NewPostoffice", "(Nil)", "NewListName", "(Nil)").Result)
        Assert.Equal("1", B.Soap("ListMember", "GetListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "cat@lm.example").Result)
        Assert.Equal("1", B.Soap("ListMember", "RemoveListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "bob@lm.example").Result)
        Assert.Equal("0", B.Soap("ListMember", "GetListMember", "PostOffice", "lm", "ListName", "club", "ListMemberAddress", "bob@lm.example").Result)
    End Sub

    <Fact>
    Public Sub Logins()
        Assert.Equal("1", B.Soap("Login", "AddLogin", "PostOffice", "lg", "Username", "joe", "Password", "pw1", "Description", "Joe", "Status", 1, "Rights", "SYSADMIN").Result)
        Assert.Equal("1", B.Soap("Login", "AddLogin", "PostOffice", "lg", "Username", "amy", "Password", "pw2", "Description", "Amy", "Status", 1, "Rights", "USER").Result)
        Dim Got = B.Soap("Login", "GetLoginObjectProperties", "PostOffice", "lg", "Username", "joe")
        ' Username joe in post office lg is stored as joe@lg.
        Assert.Equal("joe@lg", Got.Field("UserName"))
        Assert.Equal("SYSADMIN", Got.Field("Rights"))
        ' GetLogin also accepts the joined form joe@lg.
        Assert.Equal("1", B.Soap("Login", "GetLogin", "PostOffice", "lg", "Username", "joe@lg").Result)
        PagesOfTwo("Login", "ListLogin", "PostOffice", "lg", "Username", "")
        ' Changes the password to pw3 and the rights to USER; (Nil) and -1 keep the post office,
        ' status and description.
        Assert.Equal("1", B.Soap("Login", "EditLogin", "PostOffice", "lg", "Username", "joe", "NewPostOffice", "(Nil)", "NewUsername", "joe", "NewPassword", "pw3", "NewStatus", -1, "NewDescription", "(Nil)", "NewRights", "USER").Result)
        Got = B.Soap("Login", "GetLoginObjectProperties", "PostOffice", "lg", "Username", "joe")
        ' The properties answer carries the password as it was set.
        Assert.Equal("pw3", Got.Field("Password"))
        Assert.Equal("USER", Got.Field("Rights"))
        Assert.Equal("1", B.Soap("Login", "RemoveLogin", "PostOffice", "lg", "Username", "amy").Result)
        Assert.Equal("0", B.Soap("Login", "GetLogin", "PostOffice", "lg", "Username", "amy").Result)
    End Sub

    ''' <summary>
    ''' Adds an active mailbox with limit 1000 and no redirection, and returns the call's result.
    ''' </summary>
    Private Function AddMailbox(ByVal Postoffice As String, ByVal MailboxName As String) As String
        Return B.Soap("Mailbox", "AddMailbox", "Postoffice", Postoffice, "MailboxName", MailboxName, "Status", 1, "Limit", 1000, "RedirectStatus", 0, "RedirectAddress", "").Result
    End Function

    <Fact>
    Public Sub Mailboxes()
        Assert.Equal("1", AddMailbox("mb", "ann"))
        Assert.Equal("1", AddMailbox("mb", "bob"))
        Assert.Equal("1000", B.Soap("Mailbox", "GetMailboxObjectProperties", "Postoffice", "mb", "MailboxName", "ann").Field("Limit"))
        ' ListMailbox is filtered by post office alone.
        PagesOfTwo("Mailbox", "ListMailbox", "Postoffice", "mb")
        ' NewSize and NewLimit are set in the same call; GetQuota then answers the limit, 5000,
        ' and GetSize the size, 2048.
        Assert.Equal("1", B.Soap("Mailbox", "EditMailbox", "Postoffice", "mb", "MailboxName", "ann", "NewMailboxName", "(Nil)", "NewStatus", 1, "NewSize", 2048, "NewLimit", 5000, "NewRedirectStatus", -1, "NewRedirectAddress", "(Nil)").Result)
        Assert.Equal("5000", B.Soap("Mailbox", "GetQuota", "Postoffice", "mb", "MailboxName", "ann").Result)
        Assert.Equal("2048", B.Soap("Mailbox", "GetSize", "Postoffice", "mb", "MailboxName", "ann").Result)
        Assert.Equal("1", B.Soap("Mailbox", "RemoveMailbox", "Postoffice", "mb", "MailboxName", "bob").Result)
        Assert.Equal("0", B.Soap("Mailbox", "GetMailbox", "Postoffice", "mb", "MailboxName", "bob").Result)
    End Sub

    <Fact>
    Public Sub AutoResponder()
        AddMailbox("ar", "joe")
        B.Soap("AddressMap", "AddAddressMap", "AccountName", "ar", "SourceAddress", "[SMTP:joe@ar.example]", "DestinationAddress", "[SF:ar/joe]", "Scope", "0", "Status", 1)
        ' The subject is read out of the header text, so "Subject: Hello" gives Hello.
        Assert.Equal("1", B.Soap("Mailbox", "SetAutoResponderContents", "Postoffice", "ar", "MailboxName", "joe", "Header", "Subject: Hello", "MessageBody", "Hi").Result)
        Assert.Equal("Hello", B.Soap("Mailbox", "GetAutoResponderSubject", "Postoffice", "ar", "MailboxName", "joe").Result)
        ' SetAutoResponderDetails rebuilds the whole contents from the subject and the body, and
        ' the body ends the text.
        Assert.Equal("1", B.Soap("Mailbox", "SetAutoResponderDetails", "Postoffice", "ar", "MailboxName", "joe", "Subject", "Away", "MessageBody", "Back on Monday").Result)
        Dim Contents As String = B.Soap("Mailbox", "GetAutoResponderContents", "Postoffice", "ar", "MailboxName", "joe").Result
        Assert.Contains("From: joe@ar.example", Contents)
        Assert.Contains("Reply-To: <joe@ar.example>", Contents)
        Assert.EndsWith("Back on Monday", Contents)
        ' The subject now comes from the new details, Away, and not from the earlier header.
        Assert.Equal("Away", B.Soap("Mailbox", "GetAutoResponderSubject", "Postoffice", "ar", "MailboxName", "joe").Result)
        Assert.Equal("1", B.Soap("Mailbox", "SetAutoResponderStatus", "Postoffice", "ar", "MailboxName", "joe", "Status", 1).Result)
        Assert.Equal("1", B.Soap("Mailbox", "GetAutoResponderStatus", "Postoffice", "ar", "MailboxName", "joe").Result)
    End Sub

    <Fact>
    Public Sub Signatures()
        AddMailbox("sg", "ann")
        Assert.Equal("1", B.Soap("Mailbox", "SetSignature", "Postoffice", "sg", "MailboxName", "ann", "NewSignature", "-- Ann").Result)
        Assert.Equal("-- Ann", B.Soap("Mailbox", "GetSignature", "Postoffice", "sg", "MailboxName", "ann").Result)
        ' SetAutoSignatureStatus names the post office Account, and GetAutoSignatureStatus names
        ' the mailbox Mailbox rather than MailboxName; each call must use its own method's names.
        Assert.Equal("1", B.Soap("Mailbox", "SetAutoSignatureStatus", "Account", "sg", "MailboxName", "ann", "Status", 1).Result)
        Assert.Equal("1", B.Soap("Mailbox", "GetAutoSignatureStatus", "Account", "sg", "Mailbox", "ann").Result)
    End Sub

    <Fact>
    Public Sub PostOffices()
        ' The account and the post office name are the same for each post office here.
        Assert.Equal("1", B.Soap("PostOffice", "AddPostoffice", "Account", "north", "Name", "north", "Status", 1).Result)
        Assert.Equal("1", B.Soap("PostOffice", "AddPostoffice", "Account", "south", "Name", "south", "Status", 1).Result)
        Assert.Equal("1", B.Soap("PostOffice", "GetPostofficeObjectProperties", "Account", "north", "Name", "north").Field("Status"))
        ' With empty Account and Postoffice filters, exactly two post offices must be listed.
        PagesOfTwo("PostOffice", "ListPostoffice", "Account", "", "Postoffice", "")
        ' Renames north to east and sets status 0; the lookup below finds it with Account east as
        ' well as Name east.
        Assert.Equal("1", B.Soap("PostOffice", "EditPostoffice", "Account", "north", "Name", "north", "NewName", "east", "NewStatus", 0).Result)
        Assert.Equal("0", B.Soap("PostOffice", "GetPostofficeObjectProperties", "Account", "east", "Name", "east").Field("Status"))
        Assert.Equal("1", B.Soap("PostOffice", "RemovePostoffice", "Account", "south", "Name", "south").Result)
        ' south is gone after removal, so GetPostoffice answers 0.
        Assert.Equal("0", B.Soap("PostOffice", "GetPostoffice", "Account", "south", "Name", "south").Result)
    End Sub

    <Fact>
    Public Sub SystemOptions()
        ' Both sets answer 1, and the later value replaces the earlier one; SystemOption.SetOption
        ' calls RemoveItem with Value cleared, then AddItem.
        Assert.Equal("1", B.Soap("SystemOptions", "SetOption", "PostOffice", "opt", "Scope", 1, "ValueName", "MaxRecipients", "Value", "25").Result)
        Assert.Equal("1", B.Soap("SystemOptions", "SetOption", "PostOffice", "opt", "Scope", 1, "ValueName", "MaxRecipients", "Value", "30").Result)
        Assert.Equal("30", B.Soap("SystemOptions", "GetOption", "PostOffice", "opt", "Scope", 1, "ValueName", "MaxRecipients").Result)
        ' Scope 2 holds no MaxRecipients, so the answer is 0, which SystemOption.GetOption returns
        ' when FindFirst does not give 1.
        Assert.Equal("0", B.Soap("SystemOptions", "GetOption", "PostOffice", "opt", "Scope", 2, "ValueName", "MaxRecipients").Result)
    End Sub

End Class
