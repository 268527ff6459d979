''' <summary>
''' Holds clsReading objects in a CollectionBase-backed list and fills it from the tblReading and
''' tblReading_Question tables over OleDb. Each load method opens its own connection from
''' clsGeneral.ConnectionString and runs one SQL text. It builds a clsReading per row and passes it
''' through Add, so the type checks in the On overrides run for every row. None of the load methods
''' clears the list first, so calling several of them, or one of them twice, appends to the same
''' contents. On failure each method releases what it opened and throws a new Exception that keeps
''' the original as its inner exception.
''' </summary>
Public Class clsReadingCol
    Inherits CollectionBase
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Reads cast the stored Object back to clsReading. Writes go through List, so OnValidate and
    ''' OnSet both run on the new value before it is stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsReading
        Get
            Return CType(List(index), clsReading)
        End Get
        Set(ByVal Value As clsReading)
            List(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the position at which List.Add stored the value. OnValidate and OnInsert run first
    ''' and refuse anything whose runtime type is not exactly GarneTo.clsReading.
    ''' </summary>
    Public Function Add(ByVal value As clsReading) As Integer
        Return (List.Add(value))
    End Function
    ''' <summary>
    ''' Returns -1 when the value is not in the list; no type check runs on lookups.
    ''' </summary>
    Public Function indexof(ByVal value As clsReading) As Integer
        Return (List.IndexOf(value))
    End Function
    ''' <summary>
    ''' CollectionBase throws ArgumentException when the value is not found in the list.
    ''' </summary>
    Public Sub Remove(ByVal value As clsReading)
        List.Remove(value)
    End Sub
    Public Function Contains(ByVal Value As clsReading) As Boolean
        Return List.Contains(Value)
    End Function
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Compares the exact runtime type with the type resolved by name, so an instance of a
        ' class derived from clsReading is refused as well. A Nothing value fails at GetType with
        ' a NullReferenceException before the comparison is made.
        If Not value.GetType() Is System.Type.GetType("GarneTo.clsReading") Then
            Throw New ArgumentException("Value must be of type clsReading.", "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        ' Removal demands the same exact type, so only values that passed the insert check can
        ' match.
        If Not value.GetType() Is System.Type.GetType("GarneTo.clsReading") Then
            Throw New ArgumentException("Value must be of type clsReading.", "value")
        End If
    End Sub
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        ' Only the incoming value is tested; oldValue already passed the check when it was
        ' inserted.
        If Not newValue.GetType() Is System.Type.GetType("GarneTo.clsReading") Then
            Throw New ArgumentException("newValue must be of type clsReading.", "newValue")
        End If
    End Sub
    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase calls this before insert, set and remove, so each of those paths runs the
        ' same type test twice: once here and once in its own On override.
        If Not value.GetType() Is System.Type.GetType("GarneTo.clsReading") Then
            Throw New ArgumentException("value must be of type clsReading.")
        End If
    End Sub

    ''' <summary>
    ''' Selects only readings not flagged OutOfUse; Load uses it with no parameters.
    ''' </summary>
    Private wpSelectQry As String =
      " SELECT    [idReading] , " &
      "          [Reading] " &
      " FROM      tblReading " &
      " WHERE     [OutOfUse] = FALSE "

    ''' <summary>
    ''' The inner join yields one row per reading-question link, so a reading with no linked
    ''' question never appears. The {0} placeholder takes a bare numeric id, with no quotes.
    ''' </summary>
    Private wpSelectQryForIdQuestion As String =
      " SELECT    R.[idReading],RQ.[idQuestion] , " &
      "          [Reading] " &
      " FROM      tblReading AS R INNER JOIN tblReading_Question AS RQ  ON " &
      "       R.[idReading] = RQ.[idReading] " &
      " WHERE     [OutOfUse] = FALSE AND RQ.[idQuestion] = {0} "

    ''' <summary>
    ''' Same shape keyed on the reading: one row per question linked to that reading.
    ''' </summary>
    Private wpSelectQryForIdReading As String =
    " SELECT    R.[idReading],RQ.[idQuestion] , " &
    "          [Reading] " &
    " FROM      tblReading AS R INNER JOIN tblReading_Question AS RQ  ON " &
    "       R.[idReading] = RQ.[idReading] " &
    " WHERE     [OutOfUse] = FALSE AND R.[idReading] = {0} "


    ''' <summary>
    ''' The LEFT JOIN keeps readings that have no links. COUNT over idQuestion skips the nulls those
    ''' rows bring, so such readings get sumQuestions 0, while a reading linked to three questions
    ''' gets 3.
    ''' </summary>
    Private wpSelectQryCountQuestions =
      " SELECT     R.idReading,  R.Reading, count(idQuestion) AS sumQuestions " &
      " FROM       tblReading AS R  LEFT JOIN  tblReading_Question AS RQ  ON " &
      "        R.idReading = RQ.idReading " &
      " WHERE      R.OutOfUse=False " &
      " GROUP BY   R.idReading, R.Reading "

    ''' <summary>
    ''' DISTINCT applies to the whole selected row, so the result is the set of distinct
    ''' question-reading pairs despite the parentheses. tblReading is not joined, so links to
    ''' readings flagged OutOfUse are included.
    ''' </summary>
    Private wpSelectQryAlltblReading_Question =
    " SELECT Distinct(idquestion), idReading " &
    " FROM tblReading_Question "

    ''' <summary>
    ''' Appends one entry per active reading, with Id and text only; IdQuestion is not set.
    ''' </summary>
    Public Sub Load()
        Dim dbConnection As OleDb.OleDbConnection = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim dbCommand As New OleDb.OleDbCommand(wpSelectQry, dbConnection)
        dbCommand.CommandType = CommandType.Text
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection.Open()
            dbReader = dbCommand.ExecuteReader()
            Dim nextReading As clsReading = Nothing
            While dbReader.Read
                nextReading = New clsReading()
                nextReading.Id = dbReader("idReading")


                ' A null text becomes the empty string. IIf evaluates both branches, which does no
                ' harm here because reading the column does not throw.
                nextReading.Reading = IIf(IsDBNull(dbReader("Reading")), "", dbReader("Reading"))
                Me.Add(nextReading)
                nextReading = Nothing
            End While
            dbReader = Nothing
            dbCommand.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()
            dbConnection = Nothing
        Catch e As Exception
            dbCommand.Dispose()
            ' Open itself may be what failed, so Close is only attempted while the connection is
            ' actually open.
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection.Dispose()
            dbConnection = Nothing
            Throw New Exception("clsReadingCol.Load: " & e.Message.ToString(), e)
        End Try
    End Sub
    ''' <summary>
    ''' Appends one entry per active reading linked to idQuestion, each carrying that question id.
    ''' Because the argument is UInteger, formatting it yields digits only.
    ''' </summary>
    Public Sub LoadForIdQuestion(ByVal idQuestion As UInteger)
        ' 1. Copiar todos las instrucciones de la sql
        ' 2. Listar el número de Items donde aparece una cadena con forma {0}, {1}, ....
        ' 3. Reemplazar cada uno de los dichos items con la función string.format (instrucciones de la sql, item0, item1, ...)
        ' Nótese que el número de items entre llaves tienen que casar con el número de items de la función.
        Dim auxSqry As String = ""

        auxSqry = wpSelectQryForIdQuestion

        ' For example, idQuestion 12 turns the filter into RQ.[idQuestion] = 12.
        auxSqry = string.Format(auxSqry, idQuestion)



        Dim dbConnection As OleDb.OleDbConnection = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim dbCommand As New OleDb.OleDbCommand(auxSqry, dbConnection)
        dbCommand.CommandType = CommandType.Text
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection.Open()
            dbReader = dbCommand.ExecuteReader()
            Dim nextReading As clsReading = Nothing
            While dbReader.Read
                nextReading = New clsReading()
                nextReading.Id = dbReader("idReading")
                nextReading.Reading = IIf(IsDBNull(dbReader("Reading")), "", dbReader("Reading"))
                ' A null link id is stored as 0.
                nextReading.IdQuestion = IIf(IsDBNull(dbReader("idQuestion")), 0, dbReader("idQuestion"))
                Me.Add(nextReading)
                nextReading = Nothing
            End While
            dbReader = Nothing
            dbCommand.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()
            dbConnection = Nothing
        Catch e As Exception
            dbCommand.Dispose()
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection.Dispose()
            dbConnection = Nothing
            Throw New Exception("clsReadingCol.Load: " & e.Message.ToString(), e)
        End Try
    End Sub

    '----------------------------------------------------------------------------------
    ' Sub LoadForIdReading(idReading As UInteger) 
    ' Carga los readings para un determinado id
    '----------------------------------------------------------------------------------
    Public Sub LoadForIdReading(ByVal wpIdReading As UInteger)
        ' 1. Copiar todos las instrucciones de la sql
        ' 2. Listar el número de Items donde aparece una cadena con forma {0}, {1}, ....
        ' 3. Reemplazar cada uno de los dichos items con la función string.format (instrucciones de la sql, item0, item1, ...)
        ' Nótese que el número de items entre llaves tienen que casar con el número de items de la función.
        Dim auxSqry As String = ""

        auxSqry = wpSelectQryForIdReading

        ' For example, 5 gives R.[idReading] = 5. If reading 5 is linked to questions 2 and 9, two
        ' entries with Id 5 are appended, one with IdQuestion 2 and one with IdQuestion 9. A
        ' reading with no links adds nothing.
        auxSqry = string.Format(auxSqry, wpIdReading)



        Dim dbConnection As OleDb.OleDbConnection = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim dbCommand As New OleDb.OleDbCommand(auxSqry, dbConnection)
        dbCommand.CommandType = CommandType.Text
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection.Open()
            dbReader = dbCommand.ExecuteReader()
            Dim nextReading As clsReading = Nothing
            While dbReader.Read
                nextReading = New clsReading()
                nextReading.Id = dbReader("idReading")
                nextReading.Reading = IIf(IsDBNull(dbReader("Reading")), "", dbReader("Reading"))
                nextReading.IdQuestion = IIf(IsDBNull(dbReader("idQuestion")), 0, dbReader("idQuestion"))
                Me.Add(nextReading)
                nextReading = Nothing
            End While
            dbReader = Nothing
            dbCommand.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()
            dbConnection = Nothing
        Catch e As Exception
            dbCommand.Dispose()
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection.Dispose()
            dbConnection = Nothing
            Throw New Exception("clsReadingCol.Load: " & e.Message.ToString(), e)
        End Try
    End Sub

    ''' <summary>
    ''' IdQuestion on these entries holds the number of linked questions, not a question id, so
    ''' callers must read it that way.
    ''' </summary>
    Public Sub LoadReadingCountQuestions()
        Dim dbConnection As OleDb.OleDbConnection = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim dbCommand As New OleDb.OleDbCommand(wpSelectQryCountQuestions, dbConnection)
        dbCommand.CommandType = CommandType.Text
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection.Open()
            dbReader = dbCommand.ExecuteReader()
            Dim nextReading As clsReading = Nothing
            While dbReader.Read
                nextReading = New clsReading()
                nextReading.Id = dbReader("idReading")
                nextReading.Reading = IIf(IsDBNull(dbReader("Reading")), "", dbReader("Reading"))
                ' No DBNull guard is needed because COUNT gives 0, never null, for readings
                ' without links.
                nextReading.IdQuestion = dbReader("sumQuestions")
                Me.Add(nextReading)
                nextReading = Nothing
            End While
            dbReader = Nothing
            dbCommand.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()
            dbConnection = Nothing
        Catch e As Exception
            dbCommand.Dispose()
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection.Dispose()
            dbConnection = Nothing
            Throw New Exception("clsReadingCol.Load: " & e.Message.ToString(), e)
        End Try
    End Sub

    '----------------------------------------------------------------------------------
    ' Sub LoadAllTblReading_Question() 
    ' Devuelve una tabla totalmente diferente que
    ' revela la asociación completa entre las preguntas que tienen el mismo Reading 
    ' aunque no se ingresó este dato
    '----------------------------------------------------------------------------------
    Public Sub LoadAllTblReading_Question()

        ' Entries carry only Id and IdQuestion; the Reading text is left unset, and neither column
        ' is checked for null.
        Dim dbConnection As OleDb.OleDbConnection = _
            New OleDb.OleDbConnection(clsGeneral.ConnectionString)
        Dim dbCommand As New OleDb.OleDbCommand(wpSelectQryAlltblReading_Question, dbConnection)
        dbCommand.CommandType = CommandType.Text
        Dim dbReader As OleDb.OleDbDataReader = Nothing
        Try
            dbConnection.Open()
            dbReader = dbCommand.ExecuteReader()
            Dim nextReading As clsReading = Nothing
            While dbReader.Read
                nextReading = New clsReading()
                nextReading.Id = dbReader("idReading")
                nextReading.IdQuestion = dbReader("idQuestion")
                Me.Add(nextReading)
                nextReading = Nothing
            End While
            dbReader = Nothing
            dbCommand.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()
            dbConnection = Nothing
        Catch e As Exception
            dbCommand.Dispose()
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
            End If
            dbConnection.Dispose()
            dbConnection = Nothing
            Throw New Exception("clsReadingCol.Load: " & e.Message.ToString(), e)
        End Try
    End Sub

    '---------------------------------------------
    ' Listado de Readings por preguntas 
    ' relevantes
    '---------------------------------------------
    ' Fecha: 03/10/2007
    '---------------------------------------------
    Private wpSelectByQuestionList As String = _
      " SELECT          idReading  , " & _
      "              Reading  , " & _
      "              OutOfUse " & _
      " FROM            tblReading " & _
      " WHERE           idReading IN ( " & _
      " SELECT DISTINCT " & _
      "                 R.[idReading] " & _
      " FROM         (( tblReading As R  INNER JOIN " & _
      "      tblReading_Question As RQ ON R.[idReading] = RQ.[idReading] )  INNER JOIN " & _
      "      tblQuestion As Q ON Q.[idQuestion] = RQ.[idQuestion] ) " & _
      " WHERE           {0} ) "


    '---------------------------------------------
    ' Sub LoadByidQuestionList() Carga el array 
    ' de idQuestion
    '---------------------------------------------
    ' Fecha: 03/10/2007
    '---------------------------------------------
    Public Sub LoadByidQuestionList(ByVal prmidsQuestions As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestions.Count = 0 Then Exit Sub
        Dim str As String
        Dim wklDbConnection As OleDb.OleDbConnection = Nothing
        Dim wklDbCommand As OleDb.OleDbCommand = Nothing
        Dim rsReading As OleDb.OleDbDataReader = Nothing
        Dim ReadingNext As clsReading
        ' This IN condition fills the {0} of wpSelectByQuestionList's subquery. The outer query
        ' then returns each reading linked to any listed question exactly once. Readings flagged
        ' OutOfUse are included, because the outer WHERE only tests membership.
        Dim CadenaIn As String = " Q.[idQuestion] In ("
        Dim idQuestion As String
        ReadingNext = Nothing
        str = ""
        Try
            ' For Each converts each element to String, then CLng converts it to a number. An
            ' element that is not numeric throws InvalidCastException, which the Catch below
            ' wraps.
            For Each idQuestion In prmidsQuestions
                CadenaIn = CadenaIn & CLng(idQuestion).ToString() & ", "
            Next
            ' Trim drops the trailing space and Remove drops the last character, which is the
            ' final comma. For ids 3 and 7, " Q.[idQuestion] In (3, 7, " becomes "Q.[idQuestion]
            ' In (3, 7".
            CadenaIn = Trim(CadenaIn).Remove(Len(Trim(CadenaIn)) - 1)
            CadenaIn = CadenaIn & ")"
            str = wpSelectByQuestionList
            ' For ids 3 and 7, the subquery ends with WHERE Q.[idQuestion] In (3, 7) ).
            str = string.Format(str, CadenaIn)
            wklDbConnection = New OleDb.OleDbConnection(clsGeneral.ConnectionString)
            wklDbCommand = New OleDb.OleDbCommand(str, wklDbConnection)
            wklDbCommand.CommandType = CommandType.Text
            wklDbConnection.Open()
            rsReading = wklDbCommand.ExecuteReader()
            While rsReading.Read
                ReadingNext = New clsReading()
                ' Unlike the other loaders, a null Id is mapped to 0. The OutOfUse column is
                ' selected but not stored.
                ReadingNext.Id = IIf(IsDBNull(rsReading("idReading")), 0, rsReading("idReading"))
                ReadingNext.Reading = IIf(IsDBNull(rsReading("Reading")), "", rsReading("Reading"))
                Me.Add(ReadingNext)
                ReadingNext = Nothing
            End While
            ' The reader is closed before the connection, and the connection is closed here but
            ' not disposed.
            rsReading.Close()
            rsReading = Nothing
            wklDbCommand.Dispose()
            wklDbCommand = Nothing
            If wklDbConnection.State = ConnectionState.Open Then
                wklDbConnection.Close()
            End If
            wklDbConnection = Nothing
        Catch wklException As Exception
            ' Each object is tested for Nothing because the failure may come before it was
            ' created, for example in the CLng conversion, when no reader, command or connection
            ' exists yet.
            If rsReading IsNot Nothing Then
                rsReading.Close()
            End If
            rsReading = Nothing
            If wklDbCommand IsNot Nothing Then
                wklDbCommand.Dispose()
            End If
            wklDbCommand = Nothing
            If wklDbConnection IsNot Nothing AndAlso wklDbConnection.State = ConnectionState.Open Then
                wklDbConnection.Close()
            End If
            wklDbConnection = Nothing
            ' The prefix uses the runtime type name, so a derived class would report its own name
            ' in the message.
            Throw New Exception(Me.GetType().ToString() & ".LoadByidQuestionList: " & wklException.Message, wklException)
        End Try
    End Sub
End Class
