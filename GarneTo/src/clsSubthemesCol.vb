' A typed collection of clsSubtheme objects that fills itself from the tblSubtheme table over OLE
' DB. Each load method takes one of the query templates held in the fields, formats an id or a
' WHERE condition into its {0} slot, opens a connection from clsGeneral.ConnectionString and
' appends one clsSubtheme per returned row through Add. No load method clears the list first, so
' calling several of them, or one of them twice, adds to the rows already held, duplicates
' included. The On* overrides check each item's runtime type before CollectionBase changes the
' list.
Imports System.Data.OleDb

Public Class clsSubthemesCol
    Inherits CollectionBase

#Region " Variables "
    ''' <summary>
    ''' Unfiltered query used by Load; rows come back sorted by SubthemeName.
    ''' </summary>
    Private wpSelectQry As String = " SELECT " & _
                                "  [idSubtheme] " & _
                                " , " & _
                                "       [idTheme] " & _
                                " , " & _
                                "       [SubthemeName] " & _
                                " , " & _
                                "       [OutOfUse] " & _
                                " FROM     tblSubtheme " & _
                                " ORDER BY [SubthemeName] "

    ''' <summary>
    ''' {0} receives the theme id that Load_WhereID has converted with CLng.
    ''' </summary>
    Private wpSelectQryWhereTheme As String = " SELECT " & _
                            "  [idSubtheme] " & _
                            " , " & _
                            "       [idTheme] " & _
                            " , " & _
                            "       [SubthemeName] " & _
                            " , " & _
                            "       [OutOfUse] " & _
                            " FROM     tblSubtheme " & _
                            " WHERE    [idTheme] = {0} " & _
                            " ORDER BY [SubthemeName] "

    ''' <summary>
    ''' Joins tblTheme to reach the subthemes of every theme under one subject; {0} receives the
    ''' subject id. There is no ORDER BY, so rows keep whatever order the provider returns.
    ''' </summary>
    Private wpSelectQryWhereSubject As String = " SELECT " & _
                                            "    ST.[idSubtheme] " & _
                                            " , " & _
                                            "         ST.[idTheme] " & _
                                            " , " & _
                                            "         ST.[SubthemeName] " & _
                                            " , " & _
                                            "         ST.[OutOfUse] " & _
                                            " FROM " & _
                                            "      tblTheme T " & _
                                            " INNER JOIN tblSubtheme ST " & _
                                            " ON         T.[idTheme] = ST.[idTheme] " & _
                                            " WHERE      T.[idSubject] = {0} "

    ''' <summary>
    ''' {0} receives the whole condition built by LoadByidQuestionList. DISTINCT turns a subtheme
    ''' shared by several listed questions into one row.
    ''' </summary>
    Private wpSelectByQuestionList As String = " SELECT " & _
                                "     DISTINCT " & _
                                "             ST.[idSubtheme] " & _
                                "  , " & _
                                "         ST.[idtheme] " & _
                                "  , " & _
                                "         ST.[SubthemeName] " & _
                                "  , " & _
                                "         ST.[OutOfUse] " & _
                                " FROM " & _
                                "     ( tblSubTheme As ST " & _
                                " INNER JOIN " & _
                                " tblQuestion As Q " & _
                                " ON " & _
                                "         Q.[idSubTheme] = ST.[idSubTheme] ) " & _
                                " WHERE       {0} "

    ''' <summary>
    ''' Generic template whose {0} receives a condition beginning with " 1 = 1 "; any ? placeholders
    ''' in it are filled by the command's parameters in order.
    ''' </summary>
    Private wpSelectBy As String = " SELECT [idSubtheme] " & _
                                " , " & _
                                "     [idTheme] " & _
                                " , " & _
                                "     [SubthemeName] " & _
                                " , " & _
                                "     [OutOfUse] " & _
                                " FROM   tblSubtheme " & _
                                " WHERE  {0} "

#End Region

#Region " Properties "
    ''' <summary>
    ''' Default property, so callers can write col(i); an index outside 0 to Count - 1 makes the
    ''' underlying list throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As clsSubtheme
        Get
            Item = CType(List(index), clsSubtheme)
        End Get
        Set(ByVal value As clsSubtheme)
            List(index) = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Returns the zero-based position where the item was appended.
    ''' </summary>
    Public Function Add(ByVal value As clsSubtheme) As Integer
        Add = List.Add(value)
    End Function

    ''' <summary>
    ''' Returns -1 when the item is not in the list.
    ''' </summary>
    Public Function indexof(ByVal value As clsSubtheme) As Integer
        indexof = List.IndexOf(value)
    End Function

    ''' <summary>
    ''' CollectionBase throws ArgumentException when the item is not in the list.
    ''' </summary>
    Public Sub Remove(ByVal value As clsSubtheme)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsSubtheme) As Boolean
        Contains = List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The check compares exact types, so an instance of a class derived from clsSubtheme is
        ' rejected as well. A Nothing item fails at value.GetType with NullReferenceException.
        If Not value.GetType Is Type.GetType("GarneTo.clsSubtheme") Then
            Throw New ArgumentException("Value must be of type clsSubtheme.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType Is Type.GetType("GarneTo.clsSubtheme") Then
            Throw New ArgumentException("Value must be of type clsSubtheme.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the incoming value is checked; the item being replaced is not inspected.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType Is Type.GetType("GarneTo.clsSubtheme") Then
            Throw New ArgumentException("newValue must be of type clsSubtheme.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before every insert, remove and set, so each change is
    ''' type-checked here as well as in the hook above.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType Is Type.GetType("GarneTo.clsSubtheme") Then
            Throw New ArgumentException("value must be of type clsSubtheme.")
        End If
    End Sub

    ''' <summary>
    ''' Loads every subtheme. Unlike the other load methods, it also calls Theme.Load for each row,
    ''' so one further load runs per subtheme while this reader is still open.
    ''' </summary>
    Public Sub Load()
        Dim Conn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(wpSelectQry, Conn)
        Dim Rst As OleDbDataReader
        Cmd.CommandType = CommandType.Text

        Try
            Conn.Open()
            Rst = Cmd.ExecuteReader
            With Rst
                While .Read
                    Dim Row As New clsSubtheme
                    ' CUInt throws on a negative or DBNull id. The error is caught below and
                    ' rethrown with the method prefix.
                    Row.Id = CUInt(.Item("idSubtheme"))
                    Row.Theme.Id = CUInt(.Item("idTheme"))
                    ' IIf evaluates both branches and returns Object, which is converted
                    ' late-bound into the property. A null name becomes "" and a null flag becomes
                    ' False.
                    Row.SubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    Row.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    Row.Theme.Load()
                    Add(Row)
                    Row = Nothing
                End While
            End With
            ' The reader is never closed directly; the reference is dropped and the connection is
            ' closed after it.
            Rst = Nothing
            Cmd.Dispose()
            Conn.Close()
            Conn.Dispose()
            Conn = Nothing
        Catch Ex As Exception
            Cmd.Dispose()
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Conn.Dispose()
            Conn = Nothing
            Throw New Exception("clsSubthemesCol.Load: " & Ex.Message.ToString, Ex)
        End Try
    End Sub

    ''' <summary>
    ''' idTheme is untyped, so numeric text such as "12" is accepted. CLng runs before the Try, so a
    ''' value it cannot convert raises its own error without the method prefix. For 5 the condition
    ''' becomes "[idTheme] = 5".
    ''' </summary>
    Public Sub Load_WhereID(ByVal idTheme)
        Dim wlSelectSql As String = wpSelectQryWhereTheme
        wlSelectSql = String.Format(wlSelectSql, CLng(idTheme))
        Dim Conn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(wlSelectSql, Conn)
        Dim Rst As OleDbDataReader
        Cmd.CommandType = CommandType.Text

        Try
            Conn.Open()
            Rst = Cmd.ExecuteReader
            With Rst
                While .Read
                    ' Only Theme.Id is set here; the theme itself is not loaded.
                    Dim Row As New clsSubtheme
                    Row.Id = CUInt(.Item("idSubtheme"))
                    Row.Theme.Id = CUInt(.Item("idTheme"))
                    Row.SubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    Row.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    Add(Row)
                    Row = Nothing
                End While
            End With
            Rst = Nothing
            Cmd.Dispose()
            Conn.Close()
            Conn.Dispose()
            Conn = Nothing
        Catch Ex As Exception
            Cmd.Dispose()
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Conn.Dispose()
            Conn = Nothing
            Throw New Exception("clsSubthemesCol.Load: " & Ex.Message.ToString, Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Load_WhereID, filtered by subject through the join. The CLng conversion also
    ''' sits outside the Try.
    ''' </summary>
    Public Sub Load_WhereIdSubject(ByVal idSubject)
        Dim wlSelectSql As String = wpSelectQryWhereSubject
        wlSelectSql = String.Format(wlSelectSql, CLng(idSubject))
        Dim Conn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim Cmd As New OleDbCommand(wlSelectSql, Conn)
        Dim Rst As OleDbDataReader
        Cmd.CommandType = CommandType.Text

        Try
            Conn.Open()
            Rst = Cmd.ExecuteReader
            With Rst
                While .Read
                    ' As in Load_WhereID, the theme is represented only by its id.
                    Dim wlRow As New clsSubtheme
                    wlRow.Id = CUInt(.Item("idSubtheme"))
                    wlRow.Theme.Id = CUInt(.Item("idTheme"))
                    wlRow.SubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    wlRow.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    Add(wlRow)
                    wlRow = Nothing
                End While
            End With
            Rst = Nothing
            Cmd.Dispose()
            Conn.Close()
            Conn.Dispose()
            Conn = Nothing
        Catch Ex As Exception
            Cmd.Dispose()
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Conn.Dispose()
            Conn = Nothing
            Throw New Exception("clsSubthemesCol.Load: " & Ex.Message.ToString, Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the subthemes used by a set of question ids. Each element is converted with CLng, so
    ''' only numbers reach the In list; a non-numeric element fails inside the Try and is rethrown
    ''' with the method prefix.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestion As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestion.Count = 0 Then Exit Sub
        Dim wlSelectSql As String
        Dim wlConn As OleDbConnection = Nothing
        Dim wlCmd As OleDbCommand = Nothing
        Dim wlRst As OleDbDataReader = Nothing
        Dim wlIds As String = " Q.[idQuestion] In ("
        Dim wlRow As clsSubtheme = Nothing
        wlSelectSql = ""

        Try
            For Each idQuestion As String In prmidsQuestion
                wlIds &= CLng(idQuestion).ToString & ", "
            Next
            ' Drops the trailing ", " left by the loop: Trim removes the space and Remove cuts the
            ' comma. For ids 3 and 7 the text becomes "Q.[idQuestion] In (3, 7" before the closing
            ' bracket is added.
            wlIds = Trim(wlIds).Remove(Len(Trim(wlIds)) - 1)
            wlIds += ")"

            'Fill the select statement
            wlSelectSql = wpSelectByQuestionList
            ' For question ids 3 and 7, the query ends with "WHERE Q.[idQuestion] In (3, 7)".
            wlSelectSql = String.Format(wlSelectSql, wlIds)

            'Performs Query
            wlConn = New OleDbConnection(clsGeneral.ConnectionString)
            wlCmd = New OleDbCommand(wlSelectSql, wlConn)
            wlConn.Open()
            wlRst = wlCmd.ExecuteReader
            With wlRst
                While .Read
                    wlRow = New clsSubtheme
                    ' Unlike Load, a DBNull id becomes 0 here instead of throwing.
                    wlRow.Id = CUInt(IIf(IsDBNull(.Item("idSubtheme")), 0, .Item("idSubtheme")))
                    wlRow.Theme.Id = CUInt(IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme")))
                    wlRow.SubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    wlRow.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    Add(wlRow)
                    wlRow = Nothing
                End While
            End With
            ' Close ends the reader before the command and connection are released.
            wlRst.Close()
            wlRst = Nothing
            wlCmd.Dispose()
            wlCmd = Nothing
            If wlConn.State = ConnectionState.Open Then wlConn.Close()
            wlConn = Nothing
        Catch Ex As Exception
            If wlRst IsNot Nothing Then wlRst.Close()
            wlRst = Nothing
            If wlCmd IsNot Nothing Then wlCmd.Dispose()
            wlCmd = Nothing
            ' Each object is checked for Nothing because the failure may come before the object is
            ' created, for example while the id list is built.
            If wlConn IsNot Nothing AndAlso wlConn.State = ConnectionState.Open Then wlConn.Close()
            wlConn = Nothing
            ' The prefix uses the runtime type name, for example
            ' "GarneTo.clsSubthemesCol.LoadByidQuestionList: " followed by the original message.
            Throw New Exception(Me.GetType.ToString & ".LoadByidQuestionList: " & Ex.Message, Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads subthemes whose name equals the given text exactly as the provider compares it. The
    ''' name is passed as a parameter and not spliced into the SQL; the final condition is " 1 = 1
    ''' AND SubthemeName = ?".
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubThemeName As String)
        Dim wlSelectSql As String = Nothing
        Dim wlConn As OleDbConnection = Nothing
        Dim wlCmd As OleDbCommand = Nothing
        Dim wlRst As OleDbDataReader = Nothing
        ' " 1 = 1 " is always true, so each filter can be appended beginning with AND.
        Dim wlParameters As String = " 1 = 1 "
        Dim wlRow As clsSubtheme = Nothing
        wlSelectSql = ""

        Try
            'Fill wlParameters
            wlParameters &= " AND SubthemeName = ?"

            'Fill the select statement
            wlSelectSql = wpSelectBy
            wlSelectSql = String.Format(wlSelectSql, wlParameters)

            'Performs Query
            wlConn = New OleDbConnection(clsGeneral.ConnectionString)
            wlCmd = New OleDbCommand(wlSelectSql, wlConn)
            wlCmd.CommandType = CommandType.Text
            ' OLE DB binds parameters by position, not by name, so this value fills the single ?
            ' whatever name it is given.
            wlCmd.Parameters.AddWithValue("@SubthemeName", prmSubThemeName)
            wlConn.Open()
            wlRst = wlCmd.ExecuteReader
            With wlRst
                While .Read
                    wlRow = New clsSubtheme
                    wlRow.Id = CUInt(IIf(IsDBNull(.Item("idSubtheme")), 0, .Item("idSubtheme")))
                    wlRow.Theme.Id = CUInt(IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme")))
                    wlRow.SubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    wlRow.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    Add(wlRow)
                    wlRow = Nothing
                End While
            End With
            wlRst.Close()
            wlRst = Nothing
            wlCmd.Dispose()
            wlCmd = Nothing
            ' The connection is closed only if it is still open, then disposed.
            If wlConn.State = ConnectionState.Open Then wlConn.Close()
            wlConn.Dispose()
            wlConn = Nothing
        Catch Ex As Exception
            If wlRst IsNot Nothing Then wlRst.Close()
            wlRst = Nothing
            If wlCmd IsNot Nothing Then wlCmd.Dispose()
            wlCmd = Nothing
            ' The connection may still be Nothing if the failure came before it was created.
            If wlConn IsNot Nothing Then
                If wlConn.State = ConnectionState.Open Then wlConn.Close()
                wlConn.Dispose()
            End If
            wlConn = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & Ex.Message, Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like the single-argument overload, but also restricts the theme. For a name and theme 4 the
    ''' condition becomes " 1 = 1  AND SubthemeName = ? AND idTheme = 4".
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubThemeName As String, ByVal prmIdTheme As UInteger)
        Dim wlSelectSql As String = Nothing
        Dim wlConn As OleDbConnection = Nothing
        Dim wlCmd As OleDbCommand = Nothing
        Dim wlRst As OleDbDataReader = Nothing
        Dim wlParameters As String = " 1 = 1 "
        Dim wlRow As clsSubtheme = Nothing
        wlSelectSql = ""

        Try
            'Fill wlParameters
            wlParameters &= " AND SubthemeName = ? AND idTheme = " & prmIdTheme

            'Fill the select statement
            wlSelectSql = wpSelectBy
            wlSelectSql = String.Format(wlSelectSql, wlParameters)

            'Performs Query
            wlConn = New OleDbConnection(clsGeneral.ConnectionString)
            wlCmd = New OleDbCommand(wlSelectSql, wlConn)
            wlCmd.CommandType = CommandType.Text
            ' This is the only parameter; the theme id is already in the SQL text.
            wlCmd.Parameters.AddWithValue("@SubthemeName", prmSubThemeName)
            wlConn.Open()
            wlRst = wlCmd.ExecuteReader
            With wlRst
                While .Read
                    wlRow = New clsSubtheme
                    ' As in LoadByidQuestionList, DBNull ids become 0.
                    wlRow.Id = CUInt(IIf(IsDBNull(.Item("idSubtheme")), 0, .Item("idSubtheme")))
                    wlRow.Theme.Id = CUInt(IIf(IsDBNull(.Item("idTheme")), 0, .Item("idTheme")))
                    wlRow.SubthemeName = IIf(IsDBNull(.Item("SubthemeName")), "", .Item("SubthemeName"))
                    wlRow.OutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    Add(wlRow)
                    wlRow = Nothing
                End While
            End With
            wlRst.Close()
            wlRst = Nothing
            wlCmd.Dispose()
            wlCmd = Nothing
            If wlConn.State = ConnectionState.Open Then wlConn.Close()
            wlConn.Dispose()
            wlConn = Nothing
        Catch Ex As Exception
            If wlRst IsNot Nothing Then wlRst.Close()
            wlRst = Nothing
            If wlCmd IsNot Nothing Then wlCmd.Dispose()
            wlCmd = Nothing
            If wlConn IsNot Nothing Then
                If wlConn.State = ConnectionState.Open Then wlConn.Close()
                wlConn.Dispose()
            End If
            wlConn = Nothing
            ' A failure here carries the same ".LoadBy: " prefix as the other overload, so the
            ' message alone does not show which overload failed.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & Ex.Message, Ex)
        End Try
    End Sub

#End Region
End Class
