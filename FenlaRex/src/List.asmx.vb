Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports CylaTia.Administration
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Each web method wraps CylaTia.Administration.List. The post office goes into AccountName, and
''' every other field not being set is given the -1 or empty-string values seen throughout this
''' class. The library call's Long status is passed back, or 0 when the call is skipped. ListMember
''' creates this class directly and calls GetList on it to confirm that a list exists before
''' touching members.
''' </summary>
<WebService(Namespace:="http://vendor.example/FenlaRex/List")> _
Public Class List
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Sub New()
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
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            ' The designer container is disposed only on an explicit dispose; the base class
            ' cleanup runs in both cases.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod(Description:="Add a new List. A Status value of 1 will enable the List, while a Status value of 0 will disable it. A ListType value of 1 represents a moderated List, while a ListType value of 0 represents an unmoderated List. Returns 1 if the List was added successfully, otherwise returns 0 if the List already exists.")> _
    Public Function AddList(ByVal Postoffice As String, ByVal ListName As String, ByVal Description As String, ByVal Status As Long, ByVal ListType As Long, ByVal ModeratorAddress As String, ByVal DefaultAddress As String) As Long
        Dim listObject As New CylaTia.Administration.List

        listObject.AccountName = Postoffice
        listObject.ListName = ListName
        listObject.Description = Description

        ' Any Status other than 0 or 1 is stored as 0. For example, Status=5 or Status=-2 gives a
        ' disabled list rather than an error.
        If (Status < 0 Or Status > 1) Then
            listObject.ListStatus = 0
        Else
            listObject.ListStatus = Status
        End If
        ' ListType is coerced the same way: anything outside 0..1 becomes 0.
        If (ListType < 0 Or ListType > 1) Then
            listObject.ListType = 0
        Else
            listObject.ListType = ListType
        End If

        listObject.ModeratorAddress = ModeratorAddress
        listObject.ListAddress = DefaultAddress

        ' Len treats Nothing as length 0, so an empty or missing post office or list name skips
        ' AddList and returns 0. All the property assignments above still run first.
        If Len(Postoffice) > 0 And Len(ListName) > 0 Then
            AddList = listObject.AddList()
        End If

        listObject = Nothing

    End Function

    <WebMethod(Description:="Retrieve an existing List. Returns 1 if the list exists, otherwise returns 0.")> _
    Public Function GetList(ByVal Postoffice As String, ByVal ListName As String) As Long
        ' The filled properties object is thrown away; only the status is returned.
        Return GetListObjectProperties(Postoffice, ListName, Nothing)
    End Function

    <WebMethod(Description:="Retrieves the Properties of an existing List. Returns 1 if the list exists, otherwise returns 0.")> _
    Public Function GetListObjectProperties(ByVal Postoffice As String, ByVal ListName As String, ByRef ObjectProperties As CylaTia.Administration.List) As Long
        ' ObjectProperties is replaced before it is read, so the caller's value is ignored. Only
        ' AccountName and ListName carry real criteria, and the remaining fields get the same -1
        ' and empty values used by ListList, EditList and RemoveList before GetList runs.
        ObjectProperties = New CylaTia.Administration.List()
        ObjectProperties.AccountName = Postoffice
        ObjectProperties.ListName = ListName
        ObjectProperties.Description = ""
        ObjectProperties.ListStatus = -1
        ObjectProperties.ListType = -1
        ObjectProperties.ModeratorAddress = ""
        ObjectProperties.ListAddress = ""
        Return ObjectProperties.GetList()
    End Function
    <WebMethod(Description:="Returns a list of List Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> _
    Public Function ListList(ByRef ObjectList() As CylaTia.Administration.List, ByVal Postoffice As String, ByVal ListName As String, ByVal Top As Long, ByVal MaxLength As Long) As Long
        Dim Cnt As Long
        Dim result As New System.Collections.Generic.List(Of CylaTia.Administration.List)
        Dim itemObject As New CylaTia.Administration.List

        ' The search criteria are only the post office and list name; every other field starts
        ' with the -1 or empty value.
        itemObject.AccountName = Postoffice
        itemObject.ListName = ListName
        itemObject.Description = ""
        itemObject.ListStatus = -1
        itemObject.ListType = -1
        itemObject.ModeratorAddress = ""
        itemObject.ListAddress = ""

        Cnt = 0

        If (itemObject.FindFirstList() = 1) Then
            ListList = 1
            Do
                Cnt += 1
                If Not (MaxLength = -1) And Cnt > Top + MaxLength Then ListList = 2 : Exit Do
                If Cnt > Top Then
                    ' The Clone result is added because itemObject is reset and reused for the
                    ' next FindNextList call.
                    result.Add(itemObject.Clone())
                End If

                ' Every field is written back before FindNextList, because itemObject holds both
                ' the search key and the list just read.
                itemObject.AccountName = Postoffice
                itemObject.ListName = ListName
                itemObject.Description = ""
                itemObject.ListStatus = -1
                itemObject.ListType = -1
                itemObject.ModeratorAddress = ""
                itemObject.ListAddress = ""

            Loop Until itemObject.FindNextList() <> 1
            ' ObjectList is set only after at least one match, so with Top at or beyond the match
            ' count it becomes an empty array while the status is 1.
            ObjectList = result.ToArray
        End If
    End Function
    <WebMethod(Description:="Edit an existing List. (Minimum update)")> _
    Public Function EditList( _
        ByVal Postoffice As String, _
        ByVal ListName As String, _
        ByVal NewDescription As String, _
        ByVal NewAccountName As String, _
        ByVal NewListName As String, _
        ByVal NewListType As Long, _
        ByVal NewStatus As Long, _
        ByVal NewHeaderAnnotationStatus As Long, _
        ByVal NewHeaderAnnotation As String, _
        ByVal NewFooterAnnotationStatus As Long, _
        ByVal NewFooterAnnotation As String, _
        ByVal NewModeratorAddress As String, _
        ByVal NewDefaultAddress As String) As Long
        ' This is the short form of EditListFull. It takes only the basic settings and supplies
        ' fixed placeholders for every other argument of the library's EditList.
        Dim listObject As New CylaTia.Administration.List

        ' The lookup object carries only the current post office and list name; the new values
        ' travel as arguments to EditList instead.
        listObject.AccountName = Postoffice
        listObject.ListName = ListName
        listObject.Description = ""
        listObject.ListStatus = -1
        listObject.ListType = -1
        listObject.ModeratorAddress = ""
        listObject.ListAddress = ""

        ' An empty or missing new name or account means "keep the current one": NewListName ""
        ' with ListName "news" sends "news".
        If Len(NewListName) <= 0 Then NewListName = ListName
        If Len(NewAccountName) <= 0 Then NewAccountName = Postoffice
        ' Only the three status flags are forced into 0..1, each out-of-range value becoming 0.
        ' NewListType and the text values are passed on as given.
        If (NewStatus <> 0) And (NewStatus <> 1) Then NewStatus = 0
        If (NewHeaderAnnotationStatus <> 0) And (NewHeaderAnnotationStatus <> 1) Then NewHeaderAnnotationStatus = 0
        If (NewFooterAnnotationStatus <> 0) And (NewFooterAnnotationStatus <> 1) Then NewFooterAnnotationStatus = 0

        ' The arguments after NewDefaultAddress line up one for one with EditListFull's arguments
        ' from NewSubscribeMessageFileStatus through NewFromAddressMode, 28 in all. Each -1 fills
        ' a numeric slot and each "(Nil)" fills a text slot, so the order must match the library
        ' signature exactly.
        EditList = listObject.EditList( _
                                        NewDescription, _
                                        NewAccountName, _
                                        NewListName, _
                                        NewListType, _
                                        NewStatus, _
                                        NewHeaderAnnotationStatus, _
                                        NewHeaderAnnotation, _
                                        NewFooterAnnotationStatus, _
                                        NewFooterAnnotation, _
                                        NewModeratorAddress, _
                                        NewDefaultAddress, _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        "(Nil)", _
                                        "(Nil)", _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        -1, _
                                        -1, _
                                        -1, _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        "(Nil)", _
                                        -1, _
                                        -1, _
                                        -1, _
                                        -1, _
                                        -1, _
                                        -1, _
                                        -1)

        listObject = Nothing

    End Function
    ''' <summary>
    ''' This takes every setting the library's EditList accepts and passes them in the same order,
    ''' after coercing most of the flags.
    ''' </summary>
    <WebMethod(Description:="Edit an existing List. (Full update)")> _
    Public Function EditListFull( _
        ByVal Postoffice As String, _
        ByVal ListName As String, _
        ByVal NewDescription As String, _
        ByVal NewAccountName As String, _
        ByVal NewListName As String, _
        ByVal NewListType As Long, _
        ByVal NewStatus As Long, _
        ByVal NewHeaderAnnotationStatus As Long, _
        ByVal NewHeaderAnnotation As String, _
        ByVal NewFooterAnnotationStatus As Long, _
        ByVal NewFooterAnnotation As String, _
        ByVal NewModeratorAddress As String, _
        ByVal NewDefaultAddress As String, _
        ByVal NewSubscribeMessageFileStatus As Long, _
        ByVal NewSubscribeMessageFile As String, _
        ByVal NewUnsubscribeMessageFileStatus As Long, _
        ByVal NewUnsubscribeMessageFile As String, _
        ByVal NewSubjectSuffixStatus As Long, _
        ByVal NewSubjectSuffix As String, _
        ByVal NewSubjectPrefixStatus As Long, _
        ByVal NewSubjectPrefix As String, _
        ByVal NewOwner As String, _
        ByVal NewHelpMessageFileStatus As Long, _
        ByVal NewHelpMessageFile As String, _
        ByVal NewRemovalMessageFileStatus As Long, _
        ByVal NewRemovalMessageFile As String, _
        ByVal NewReplyToMode As Long, _
        ByVal NewMaxMessageSize As Long, _
        ByVal NewPostingMode As Long, _
        ByVal NewSubScriptionMode As Long, _
        ByVal NewAuthenticationMode As Long, _
        ByVal NewPassword As String, _
        ByVal NewDigestMode As Long, _
        ByVal NewDigestMailbox As String, _
        ByVal NewDigestAnnotationMode As Long, _
        ByVal NewDigestAttachmentMode As Long, _
        ByVal NewDigestMessageSeparationMode As Long, _
        ByVal NewDigestSchedulingStatus As Long, _
        ByVal NewDigestSchedulingMode As Long, _
        ByVal NewDigestSchedulingInterval As Long, _
        ByVal NewFromAddressMode As Long) As Long
        ' As in EditList, only AccountName and ListName identify the list to change, and the other
        ' fields get the -1 or empty values.
        Dim listObject As New CylaTia.Administration.List

        listObject.AccountName = Postoffice
        listObject.ListName = ListName
        listObject.Description = ""
        listObject.ListStatus = -1
        listObject.ListType = -1
        listObject.ModeratorAddress = ""
        listObject.ListAddress = ""

        ' An empty new list name or account name falls back to the current value, as in EditList.
        If Len(NewListName) <= 0 Then NewListName = ListName
        If Len(NewAccountName) <= 0 Then NewAccountName = Postoffice
        ' Every status and mode flag outside 0..1 is forced to 0; for example, NewDigestMode=3 is
        ' sent as 0. NewListType, NewMaxMessageSize, NewDigestSchedulingInterval and all text
        ' values are not checked here and go to the library unchanged.
        If (NewStatus <> 0) And (NewStatus <> 1) Then NewStatus = 0
        If (NewHeaderAnnotationStatus <> 0) And (NewHeaderAnnotationStatus <> 1) Then NewHeaderAnnotationStatus = 0
        If (NewFooterAnnotationStatus <> 0) And (NewFooterAnnotationStatus <> 1) Then NewFooterAnnotationStatus = 0
        If (NewSubscribeMessageFileStatus <> 0) And (NewSubscribeMessageFileStatus <> 1) Then NewSubscribeMessageFileStatus = 0
        If (NewUnsubscribeMessageFileStatus <> 0) And (NewUnsubscribeMessageFileStatus <> 1) Then NewUnsubscribeMessageFileStatus = 0
        If (NewSubjectSuffixStatus <> 0) And (NewSubjectSuffixStatus <> 1) Then NewSubjectSuffixStatus = 0
        If (NewSubjectPrefixStatus <> 0) And (NewSubjectPrefixStatus <> 1) Then NewSubjectPrefixStatus = 0
        If (NewHelpMessageFileStatus <> 0) And (NewHelpMessageFileStatus <> 1) Then NewHelpMessageFileStatus = 0
        If (NewRemovalMessageFileStatus <> 0) And (NewRemovalMessageFileStatus <> 1) Then NewRemovalMessageFileStatus = 0
        If (NewReplyToMode <> 0) And (NewReplyToMode <> 1) Then NewReplyToMode = 0
        If (NewPostingMode <> 0) And (NewPostingMode <> 1) Then NewPostingMode = 0
        If (NewSubScriptionMode <> 0) And (NewSubScriptionMode <> 1) Then NewSubScriptionMode = 0
        If (NewAuthenticationMode <> 0) And (NewAuthenticationMode <> 1) Then NewAuthenticationMode = 0
        If (NewDigestMode <> 0) And (NewDigestMode <> 1) Then NewDigestMode = 0
        If (NewDigestAnnotationMode <> 0) And (NewDigestAnnotationMode <> 1) Then NewDigestAnnotationMode = 0
        If (NewDigestAttachmentMode <> 0) And (NewDigestAttachmentMode <> 1) Then NewDigestAttachmentMode = 0
        If (NewDigestMessageSeparationMode <> 0) And (NewDigestMessageSeparationMode <> 1) Then NewDigestMessageSeparationMode = 0
        If (NewDigestSchedulingStatus <> 0) And (NewDigestSchedulingStatus <> 1) Then NewDigestSchedulingStatus = 0
        If (NewDigestSchedulingMode <> 0) And (NewDigestSchedulingMode <> 1) Then NewDigestSchedulingMode = 0
        If (NewFromAddressMode <> 0) And (NewFromAddressMode <> 1) Then NewFromAddressMode = 0

        ' The argument order must match the library's EditList exactly, because many neighbouring
        ' parameters share the Long type and a swap would not be caught by the compiler.
        EditListFull = listObject.EditList( _
                                            NewDescription, _
                                            NewAccountName, _
                                            NewListName, _
                                            NewListType, _
                                            NewStatus, _
                                            NewHeaderAnnotationStatus, _
                                            NewHeaderAnnotation, _
                                            NewFooterAnnotationStatus, _
                                            NewFooterAnnotation, _
                                            NewModeratorAddress, _
                                            NewDefaultAddress, _
                                            NewSubscribeMessageFileStatus, _
                                            NewSubscribeMessageFile, _
                                            NewUnsubscribeMessageFileStatus, _
                                            NewUnsubscribeMessageFile, _
                                            NewSubjectSuffixStatus, _
                                            NewSubjectSuffix, _
                                            NewSubjectPrefixStatus, _
                                            NewSubjectPrefix, _
                                            NewOwner, _
                                            NewHelpMessageFileStatus, _
                                            NewHelpMessageFile, _
                                            NewRemovalMessageFileStatus, _
                                            NewRemovalMessageFile, _
                                            NewReplyToMode, _
                                            NewMaxMessageSize, _
                                            NewPostingMode, _
                                            NewSubScriptionMode, _
                                            NewAuthenticationMode, _
                                            NewPassword, _
                                            NewDigestMode, _
                                            NewDigestMailbox, _
                                            NewDigestAnnotationMode, _
                                            NewDigestAttachmentMode, _
                                            NewDigestMessageSeparationMode, _
                                            NewDigestSchedulingStatus, _
                                            NewDigestSchedulingMode, _
                                            NewDigestSchedulingInterval, _
                                            NewFromAddressMode)

        listObject = Nothing

    End Function

    <WebMethod(Description:="Remove an existing List. Returns 1 if List successfully removed, otherwise returns 0")> _
    Public Function RemoveList(ByVal Postoffice As String, ByVal ListName As String) As Long
        ' Removal makes no existence check first, so the status comes straight from the library's
        ' RemoveList.
        Dim listObject As New CylaTia.Administration.List
        listObject.AccountName = Postoffice
        listObject.ListName = ListName
        listObject.Description = ""
        listObject.ListStatus = -1
        listObject.ListType = -1
        listObject.ModeratorAddress = ""
        listObject.ListAddress = ""

        RemoveList = listObject.RemoveList()
        listObject = Nothing
    End Function

    <WebMethod(Description:="Get the header text for a List.")> _
    Public Function GetHeader(ByVal Postoffice As String, ByVal ListName As String) As String
        Dim retVal As String
        Dim listObject As New CylaTia.Administration.List

        ' The header and footer calls pass the post office and list name as arguments, rather than
        ' setting them as properties the way the other methods do, so the new object needs no
        ' setup.
        retVal = listObject.GetHeader(Postoffice, ListName)

        listObject = Nothing
        Return retVal
    End Function

    <WebMethod(Description:="Get the footer text for a List.")> _
    Public Function GetFooter(ByVal Postoffice As String, ByVal ListName As String) As String
        Dim retVal As String
        Dim listObject As New CylaTia.Administration.List

        retVal = listObject.GetFooter(Postoffice, ListName)

        listObject = Nothing
        Return retVal
    End Function

    <WebMethod(Description:="Set the header text for a List.")> _
    Public Function SetHeader(ByVal Postoffice As String, ByVal ListName As String, ByVal ListHeader As String) As Long
        Dim listObject As New CylaTia.Administration.List

        ' The library's SetHeader status is returned as is; as with the getters, the list is not
        ' looked up first.
        SetHeader = listObject.SetHeader(Postoffice, ListName, ListHeader)

        listObject = Nothing
    End Function

    <WebMethod(Description:="Set the footer text for a List.")> _
    Public Function SetFooter(ByVal Postoffice As String, ByVal ListName As String, ByVal ListFooter As String) As Long
        Dim listObject As New CylaTia.Administration.List

        SetFooter = listObject.SetFooter(Postoffice, ListName, ListFooter)

        listObject = Nothing
    End Function

End Class
