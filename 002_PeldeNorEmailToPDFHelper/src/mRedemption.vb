''' <summary>
''' The Redemption session (ProgID Redemption.RDOSession) through which the email tools read
''' Outlook items and .msg files, and the safe access to an item's fields.
''' </summary>
Public Module mRedemption
    Public objRdoSession As Object = Nothing
    ''' <summary>
    ''' True once a session was started in this process.
    ''' </summary>
    Public RedemptionLoaded As Boolean

    ''' <summary>
    ''' Starts the session when there is none, on Outlook's session when the add-in has it
    ''' (ounCurrNameSpace), else logged on by itself. False when Redemption can't be started.
    ''' </summary>
    Public Function StartRdoSession() As Boolean
        On Error GoTo L0
        If objRdoSession Is Nothing Then
            objRdoSession = CreateObject("Redemption.RDOSession")
            If ounCurrNameSpace IsNot Nothing Then
                objRdoSession.MAPIOBJECT = ounCurrNameSpace.MAPIOBJECT
            Else
                objRdoSession.Logon()
            End If
            RedemptionLoaded = True
        End If
        Return True
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mRedemption.StartRdoSession")
        objRdoSession = Nothing
        Return False
    End Function

    Public Sub subShutdownRdoSession(ByVal blnCollect As Boolean)
        On Error Resume Next
        If objRdoSession IsNot Nothing Then objRdoSession.Logoff()
        ReleaseCOM(objRdoSession, blnCollect)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' The Redemption message of an Outlook item, found by its EntryID; the item itself when it has
    ''' none or Redemption can't read it.
    ''' </summary>
    Public Function GetSafeObject(ByVal objItem As Object) As Object
        On Error Resume Next
        GetSafeObject = objItem
        If StartRdoSession() AndAlso CStr(objItem.EntryID) <> "" Then GetSafeObject = objRdoSession.GetMessageFromID(objItem.EntryID)
        If GetSafeObject Is Nothing Then GetSafeObject = objItem
        Err.Clear()
    End Function

    ''' <summary>
    ''' The plain-text body of an item, "" when it can't be read.
    ''' </summary>
    Public Function GetSafeBody(ByVal objItem As Object) As String
        On Error Resume Next
        GetSafeBody = ""
        GetSafeBody = CStr(objItem.Body)
        Err.Clear()
    End Function

    ''' <summary>
    ''' Reads the property strFieldName of an item into strValue ("" when it can't be read) and
    ''' returns it.
    ''' </summary>
    Public Function GetSafeFieldValue(ByVal objItem As Object, ByVal strFieldName As String, ByRef strValue As String) As String
        On Error Resume Next
        strValue = ""
        strValue = CStr(CallByName(objItem, strFieldName, CallType.Get))
        Err.Clear()
        Return strValue
    End Function
End Module
