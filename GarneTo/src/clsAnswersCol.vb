' Loads answer rows from the tblAnswer table over OLE DB into a typed list of clsAnswer objects
' and rejects objects of any other type. Each Load method builds its SQL text from one of the
' query templates held in the fields, opens its own connection from clsGeneral.ConnectionString,
' reads the rows, maps DBNull to a default for most columns and appends one clsAnswer per row
' through Add. None of the loaders clears the list first, so successive calls accumulate. A
' failure inside a loader's Try is rethrown wrapped with the method name after its command and
' connection are released. Add, Remove and the indexer setter all pass through the type checks in
' the On overrides.
Imports System.Data.OleDb

''' <summary>
''' Inheriting CollectionBase gives an inner list reached through List, which calls the On hooks
''' overridden below around every change.
''' </summary>
Public Class clsAnswersCol
    Inherits CollectionBase

#Region " Attributes "

    ''' <summary>
    ''' Query used by Load. It has no placeholder and no ORDER BY, so rows come back in whatever
    ''' order the database returns. The OutOfUse = FALSE filter keeps answers marked out of use out
    ''' of the list.
    ''' </summary>
    Private wpSelectQry As String = " SELECT   [idAnswer], [idQuestion], " & _
                                         "[AnswerText], [CorrectAnswer], " & _
                                         "[OutOfUse], [IncludesVideo], " & _
                                         "[IncludesAudio], [IncludesImage], " & _
                                         "[PairUnion], [Sequence], [AnswerImage] " & _
                                         " FROM     tblAnswer " & _
                                         " WHERE    [OutOfUse] = FALSE "

    ''' <summary>
    ''' Template for LoadForIdQuestion. String.Format puts the question id into {0}, and an ORDER BY
    ''' may be appended after the OutOfUse filter. For id 12 the WHERE reads [idQuestion] = 12 AND
    ''' [OutOfUse] = FALSE.
    ''' </summary>
    Private wpSelectQryForIdQuestion As String = " SELECT [idAnswer], [idQuestion], " & _
                                                 "[AnswerText], [CorrectAnswer], " & _
                                                 "[OutOfUse], [IncludesVideo], " & _
                                                 "[IncludesAudio], [IncludesImage], " & _
                                                 "[PairUnion], [Sequence], [AnswerImage] " & _
                                                 " FROM tblAnswer " & _
                                                 " WHERE [idQuestion] = {0} AND [OutOfUse] = FALSE "

    ''' <summary>
    ''' Template for LoadByidQuestionList, where {0} takes a condition on the Q alias. The inner
    ''' query joins each answer to tblQuestion, so answers whose idQuestion has no question row are
    ''' left out, and the outer IN returns each answer once. Every column carries a trailing 2 in
    ''' its alias and the reader looks columns up by those aliases, so renaming one here needs the
    ''' same change in the read loop. This template has no OutOfUse filter.
    ''' </summary>
    Private wpSelectByQuestionList As String = " SELECT A2.[idAnswer] As [idAnswer2] " & _
                                               " ,      A2.[idQuestion] As [idQuestion2] " & _
                                               " ,      A2.[AnswerText] As [AnswerText2] " & _
                                               " ,      A2.[CorrectAnswer] As [CorrectAnswer2] " & _
                                               " ,      A2.[OutOfUse] As [OutOfUse2] " & _
                                               " ,      A2.[IncludesVideo] As [IncludesVideo2] " & _
                                               " ,      A2.[IncludesAudio] As [IncludesAudio2] " & _
                                               " ,      A2.[IncludesImage] As [IncludesImage2] " & _
                                               " ,      A2.[AnswerImage] As [AnswerImage2] " & _
                                               " ,      A2.[AnswerVideo] As [AnswerVideo2] " & _
                                               " ,      A2.[AnswerAudio] As [AnswerAudio2] " & _
                                               " ,      A2.[PairUnion] As [PairUnion2] " & _
                                               " ,      A2.[Sequence] As [Sequence2] " & _
                                               " FROM   tblAnswer As A2 " & _
                                               " WHERE  A2.[idAnswer] IN ( " & _
                                               "                           SELECT DISTINCT " & _
                                               "                                         A1.[idAnswer] " & _
                                               "                           FROM          tblAnswer As A1 " & _
                                               "                           INNER JOIN    tblQuestion As Q " & _
                                               "                           ON            Q.[idQuestion] = A1.[idQuestion] " & _
                                               "                           WHERE         {0} " & _
                                               "                           ) "
    ''' <summary>
    ''' Template for both LoadBy overloads. {0} receives the whole WHERE condition, which those
    ''' methods start with 1 = 1 so that further terms can be appended with AND. There is no
    ''' OutOfUse filter, so answers marked out of use are returned too.
    ''' </summary>
    Private wpSelectBy As String = " SELECT [idAnswer] " & _
                                         " ,      [idQuestion] " & _
                                         " ,      [AnswerText] " & _
                                         " ,      [CorrectAnswer] " & _
                                         " ,      [OutOfUse] " & _
                                         " ,      [IncludesVideo] " & _
                                         " ,      [IncludesAudio] " & _
                                         " ,      [IncludesImage] " & _
                                         " ,      [PairUnion] " & _
                                         " ,      [Sequence] " & _
                                         " ,      [AnswerImage] " & _
                                         " FROM   tblAnswer " & _
                                         " WHERE  {0} "
#End Region


    ''' <summary>
    ''' An index outside 0 to Count - 1 throws from the inner list. Setting an item runs OnValidate
    ''' and OnSet before the value is stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsAnswer
        Get
            Return CType(List.Item(index), clsAnswer)
        End Get
        Set(ByVal value As clsAnswer)
            List.Item(index) = value
        End Set
    End Property

    ' Agrega un objeto clsAnswer a la colección. 
    ' Devuelve el índice que ocupa. 
    Public Function Add(ByVal value As clsAnswer) As Integer
        ' OnValidate and OnInsert run before the item is stored, so a value of the wrong type
        ' throws and nothing is added.
        Return (List.Add(value))
    End Function

    ' Devuelve el índice de un objeto clsAnswer 
    ' o –1 si no lo encuentra en la colección. 
    Public Function indexof(ByVal value As clsAnswer) As Integer
        Return (List.IndexOf(value))
    End Function

    ' Elimina de la colección el objeto clsAnswer indicado. 
    Public Sub Remove(ByVal value As clsAnswer)
        ' CollectionBase throws ArgumentException when the value is not in the list instead of
        ' ignoring it.
        List.Remove(value)
    End Sub

    ' Indica si la colección contiene un objeto clsAnswer determinado. 
    Public Function Contains(ByVal Value As clsAnswer) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The check compares the exact runtime type, so a subclass of clsAnswer is rejected as
        ' well. The type is looked up by the literal name GarneTo.clsAnswer, so renaming the class
        ' or its namespace makes every insert fail.
        If Not value.GetType Is System.Type.GetType("GarneTo.clsAnswer") Then
            Throw New ArgumentException("Value must be of type clsAnswer.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        ' CollectionBase has already run OnValidate with the same test, so this check fails only
        ' for values that would have failed there.
        If Not value.GetType Is System.Type.GetType("GarneTo.clsAnswer") Then
            Throw New ArgumentException("Value must be of type clsAnswer.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        ' Only the incoming value is tested, because the value it replaces was checked when it
        ' entered the list.
        If Not newValue.GetType Is System.Type.GetType("GarneTo.clsAnswer") Then
            Throw New ArgumentException("newValue must be of type clsAnswer.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase calls this before Add, Insert, Remove and the indexer setter, so this is
        ' the first type check a foreign object meets.
        If Not value.GetType Is System.Type.GetType("GarneTo.clsAnswer") Then
            Throw New ArgumentException("value must be of type clsAnswer.")
        End If
    End Sub
#Region " Select Methods "
    ''' <summary>
    ''' Appends every row of wpSelectQry to whatever the list already holds, so calling it twice
    ''' gives each answer twice.
    ''' </summary>
    Public Sub Load()
        '   Designed to run directly. Load everything
        Dim SelectQuery As String = wpSelectQry
        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(SelectQuery, cnn)
        Dim dr As OleDbDataReader
        cmd.CommandType = CommandType.Text

        Try
            cnn.Open()
            dr = cmd.ExecuteReader()
            While (dr.Read())
                Dim ob As New clsAnswer
                ' idAnswer is assigned without a DBNull test. The other columns fall back to 0, an
                ' empty string or False when they are null.
                ob.Id = dr("idAnswer")
                ob.Question.Id = IIf(IsDBNull(dr("idQuestion")), 0, dr("idQuestion"))
                ob.AnswerText = IIf(IsDBNull(dr("AnswerText")), "", dr("AnswerText"))
                ob.CorrectAnswer = IIf(IsDBNull(dr("CorrectAnswer")), False, dr("CorrectAnswer"))
                ob.OutOfUse = IIf(IsDBNull(dr("OutOfUse")), False, dr("OutOfUse"))
                ob.IncludesVideo = IIf(IsDBNull(dr("IncludesVideo")), False, dr("IncludesVideo"))
                ob.IncludesAudio = IIf(IsDBNull(dr("IncludesAudio")), False, dr("IncludesAudio"))
                ob.IncludesImage = IIf(IsDBNull(dr("IncludesImage")), False, dr("IncludesImage"))
                ob.PairUnion = IIf(IsDBNull(dr("PairUnion")), 0, dr("PairUnion"))
                ob.Sequence = IIf(IsDBNull(dr("Sequence")), 0, dr("Sequence"))
                ob.Media = IIf(IsDBNull(dr("AnswerImage")), "", dr("AnswerImage"))
                ' Add runs the type checks. Rows added before a later failure stay in the list
                ' when the exception is rethrown.
                Me.Add(ob)
                ob = Nothing
            End While

            dr = Nothing
            cmd.Dispose()
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch ex As Exception
            cmd.Dispose()
            ' The state test lets this cleanup run whether the failure happened before Open or
            ' after it.
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            cnn = Nothing
            ' The original exception is kept as InnerException, and its message is prefixed with
            ' the class and method label.
            Throw New Exception("clsAnswersCol.Load: " & ex.Message.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' wpIdQuestion is a UInteger, so its ToString is digits only and goes straight into the SQL
    ''' text.
    ''' </summary>
    Public Sub LoadForIdQuestion(ByVal wpIdQuestion As UInteger, ByVal wpOrderByName As String)
        Dim SelectQuery As String = wpSelectQryForIdQuestion
        SelectQuery = String.Format(SelectQuery, wpIdQuestion.ToString)
        ' Only these three exact strings add an ORDER BY. Any other value, including an empty
        ' string, leaves the order to the database. The value "idQuestion" sorts by [idAnswer],
        ' because the WHERE already fixes a single question id. For id 12 and "Sequence", the
        ' query ends in [idQuestion] = 12 AND [OutOfUse] = FALSE  ORDER BY [Sequence].
        Select Case wpOrderByName
            Case "idQuestion"
                SelectQuery &= " ORDER BY [idAnswer] "
            Case "PairUnion AND Sequence"
                ' Rows are grouped by PairUnion and then ordered by Sequence within each PairUnion
                ' value.
                SelectQuery &= " ORDER BY [PairUnion],[Sequence] "
            Case "Sequence"
                SelectQuery &= " ORDER BY [Sequence] "
        End Select

        ' From here rows are read and mapped the same way as in Load and are appended to the
        ' existing contents.
        Dim cnn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(SelectQuery, cnn)
        Dim dr As OleDbDataReader
        cmd.CommandType = CommandType.Text

        Try
            cnn.Open()
            dr = cmd.ExecuteReader()
            While (dr.Read())
                Dim ob As New clsAnswer
                ob.Id = dr("idAnswer")
                ob.Question.Id = IIf(IsDBNull(dr("idQuestion")), 0, dr("idQuestion"))
                ob.AnswerText = IIf(IsDBNull(dr("AnswerText")), "", dr("AnswerText"))
                ob.CorrectAnswer = IIf(IsDBNull(dr("CorrectAnswer")), False, dr("CorrectAnswer"))
                ob.OutOfUse = IIf(IsDBNull(dr("OutOfUse")), False, dr("OutOfUse"))
                ob.IncludesVideo = IIf(IsDBNull(dr("IncludesVideo")), False, dr("IncludesVideo"))
                ob.IncludesAudio = IIf(IsDBNull(dr("IncludesAudio")), False, dr("IncludesAudio"))
                ob.IncludesImage = IIf(IsDBNull(dr("IncludesImage")), False, dr("IncludesImage"))
                ob.PairUnion = IIf(IsDBNull(dr("PairUnion")), 0, dr("PairUnion"))
                ob.Sequence = IIf(IsDBNull(dr("Sequence")), 0, dr("Sequence"))
                ob.Media = IIf(IsDBNull(dr("AnswerImage")), "", dr("AnswerImage"))
                Me.Add(ob)
                ob = Nothing
            End While

            dr = Nothing
            cmd.Dispose()
            cnn.Close()
            cnn.Dispose()
            cnn = Nothing
        Catch ex As Exception
            cmd.Dispose()
            If cnn.State = ConnectionState.Open Then cnn.Close()
            cnn.Dispose()
            cnn = Nothing
            Throw New Exception("clsAnswersCol.LoadIdQuestion: " & ex.Message.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the answers of every question id in the list, including answers marked out of use.
    ''' Each element is read as a String and then converted with CLng, so a non-numeric entry throws
    ''' inside the Try and is rethrown wrapped.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestions As System.Collections.ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestions.Count = 0 Then Exit Sub
        Dim SqlWhere As String = " Q.[idQuestion] In ("
        Dim Answer As clsAnswer = Nothing
        Dim selectQuery As String = ""
        Dim connection As System.Data.OleDb.OleDbConnection = Nothing
        Dim Command As System.Data.OleDb.OleDbCommand = Nothing
        Dim Reader As System.Data.OleDb.OleDbDataReader = Nothing

        Try

            For Each idQuestion As String In prmidsQuestions
                ' CLng turns each entry into a whole number before concatenation, so a string such
                ' as " 7 " is written as 7 and only numeric text reaches the SQL.
                SqlWhere &= CLng(idQuestion) & ", "
            Next
            ' Trim drops the trailing space and Remove drops the last
            ' character, which is then the trailing comma. For ids 3 and 7, " Q.[idQuestion] In
            ' (3, 7, " becomes "Q.[idQuestion] In (3, 7" before the closing parenthesis is added.
            SqlWhere = Trim(SqlWhere).Remove(Len(Trim(SqlWhere)) - 1)
            SqlWhere &= ")"

            selectQuery = wpSelectByQuestionList
            ' The finished IN condition fills {0} of the inner query. For ids 3 and 7, that
            ' query's WHERE reads Q.[idQuestion] In (3, 7).
            selectQuery = String.Format(selectQuery, SqlWhere)
            connection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
            Command = New System.Data.OleDb.OleDbCommand(selectQuery, connection)

            connection.Open()
            Reader = Command.ExecuteReader

            While (Reader.Read())
                Answer = New clsAnswer

                ' Columns are read by their 2-suffixed aliases. Unlike in Load, idAnswer here also
                ' falls back to 0 when it is null.
                Answer.Id = IIf(IsDBNull(Reader("idAnswer2")), 0, Reader("idAnswer2"))
                Answer.Question.Id = IIf(IsDBNull(Reader("idQuestion2")), 0, Reader("idQuestion2"))
                Answer.AnswerText = IIf(IsDBNull(Reader("AnswerText2")), "", Reader("AnswerText2"))
                Answer.CorrectAnswer = IIf(IsDBNull(Reader("CorrectAnswer2")), False, Reader("CorrectAnswer2"))
                Answer.OutOfUse = IIf(IsDBNull(Reader("OutOfUse2")), False, Reader("OutOfUse2"))
                Answer.IncludesVideo = IIf(IsDBNull(Reader("IncludesVideo2")), False, Reader("IncludesVideo2"))
                Answer.IncludesAudio = IIf(IsDBNull(Reader("IncludesAudio2")), False, Reader("IncludesAudio2"))
                Answer.IncludesImage = IIf(IsDBNull(Reader("IncludesImage2")), False, Reader("IncludesImage2"))
                Answer.PairUnion = IIf(IsDBNull(Reader("PairUnion2")), 0, Reader("PairUnion2"))
                Answer.Sequence = IIf(IsDBNull(Reader("Sequence2")), 0, Reader("Sequence2"))
                Answer.Media = IIf(IsDBNull(Reader("AnswerImage2")), "", Reader("AnswerImage2"))

                ' Each question's answers arrive in whatever order the database returns, because
                ' the template has no ORDER BY.
                Me.Add(Answer)

                Answer = Nothing
            End While

            Reader.Close()
            Reader = Nothing
            Command.Dispose()
            Command = Nothing

            If connection.State = ConnectionState.Open Then connection.Close()
            connection = Nothing
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            Reader = Nothing

            If Command IsNot Nothing Then Command.Dispose()
            Command = Nothing

            ' Each object is tested for Nothing because the failure may occur before it was
            ' created, for example in the CLng loop before any connection exists.
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Open Then connection.Close()
            connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadByidQuestionList: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads every answer whose text equals the argument, with no OutOfUse filter, and appends the
    ''' results to the list.
    ''' </summary>
    Public Sub LoadBy(ByVal prmAnswerText As String)
        Dim _Answer As clsAnswer = Nothing
        Dim Command As OleDbCommand = Nothing
        Dim Connection As OleDbConnection = Nothing
        Dim Reader As OleDbDataReader = Nothing
        Dim SelectQuery As String
        Dim SqlWhere As String = " 1 = 1 "
        SelectQuery = ""

        Try
            ' The text is bound through a parameter marker rather than concatenated into the SQL
            ' string.
            SqlWhere &= " AND AnswerText = ?"

            SelectQuery = wpSelectBy
            SelectQuery = String.Format(SelectQuery, SqlWhere)
            Connection = New OleDbConnection(clsGeneral.ConnectionString)
            Command = New OleDbCommand(SelectQuery, Connection)
            Command.CommandType = System.Data.CommandType.Text
            ' OLE DB binds ? markers by position, so the name given here has no effect. Each + in
            ' the search text is first replaced with &plus;, so "2+2" is compared against the
            ' stored text 2&plus;2. A Nothing argument fails at Replace and is rethrown wrapped.
            Command.Parameters.AddWithValue("?", prmAnswerText.Replace("+", "&plus;"))
            Connection.Open()
            Reader = Command.ExecuteReader()

            While (Reader.Read())
                _Answer = New clsAnswer
                _Answer.Id = IIf(IsDBNull(Reader("idAnswer")), 0, Reader("idAnswer"))
                _Answer.Question.Id = IIf(IsDBNull(Reader("idQuestion")), 0, Reader("idQuestion"))
                _Answer.AnswerText = IIf(IsDBNull(Reader("AnswerText")), "", Reader("AnswerText"))
                _Answer.CorrectAnswer = IIf(IsDBNull(Reader("CorrectAnswer")), False, Reader("CorrectAnswer"))
                _Answer.OutOfUse = IIf(IsDBNull(Reader("OutOfUse")), False, Reader("OutOfUse"))
                _Answer.IncludesVideo = IIf(IsDBNull(Reader("IncludesVideo")), False, Reader("IncludesVideo"))
                _Answer.IncludesAudio = IIf(IsDBNull(Reader("IncludesAudio")), False, Reader("IncludesAudio"))
                _Answer.IncludesImage = IIf(IsDBNull(Reader("IncludesImage")), False, Reader("IncludesImage"))
                _Answer.PairUnion = IIf(IsDBNull(Reader("PairUnion")), 0, Reader("PairUnion"))
                _Answer.Sequence = IIf(IsDBNull(Reader("Sequence")), 0, Reader("Sequence"))
                _Answer.Media = IIf(IsDBNull(Reader("AnswerImage")), "", Reader("AnswerImage"))
                ' Add runs the type checks for each row, and matches appear in database order.
                Me.Add(_Answer)
                _Answer = Nothing
            End While
            Reader.Close()
            Reader = Nothing
            Command.Dispose()
            Command = Nothing
            If Connection.State = ConnectionState.Open Then Connection.Close()
            Connection.Dispose()
            Connection = Nothing
        Catch ex As Exception
            ' Each object is tested for Nothing because the failure may come before the
            ' connection, command or reader was created.
            If Reader IsNot Nothing Then Reader.Close()
            Reader = Nothing
            If Command IsNot Nothing Then Command.Dispose()
            Command = Nothing
            If Connection IsNot Nothing AndAlso Connection.State = ConnectionState.Open Then Connection.Close()
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same text search as the single-argument overload, restricted to one question id.
    ''' </summary>
    Public Sub LoadBy(ByVal prmAnswerText As String, ByVal prmidQuestion As UInteger)
        Dim _Answer As clsAnswer = Nothing
        Dim Command As OleDbCommand = Nothing
        Dim Connection As OleDbConnection = Nothing
        Dim Reader As OleDbDataReader = Nothing
        Dim SelectQuery As String
        Dim SqlWhere As String = " 1 = 1 "
        SelectQuery = ""

        Try
            ' The UInteger question id is concatenated as digits, and the text remains the only
            ' positional parameter. For id 5 the condition reads 1 = 1  AND AnswerText = ? AND
            ' idQuestion = 5.
            SqlWhere &= " AND AnswerText = ? AND idQuestion = " & prmidQuestion

            SelectQuery = wpSelectBy
            SelectQuery = String.Format(SelectQuery, SqlWhere)
            Connection = New OleDbConnection(clsGeneral.ConnectionString)
            Command = New OleDbCommand(SelectQuery, Connection)
            Command.CommandType = System.Data.CommandType.Text
            ' The same &plus; substitution as in the other overload is applied, so both overloads
            ' search the same stored form of the text.
            Command.Parameters.AddWithValue("?", prmAnswerText.Replace("+", "&plus;"))
            Connection.Open()
            Reader = Command.ExecuteReader()

            While (Reader.Read())
                _Answer = New clsAnswer
                _Answer.Id = IIf(IsDBNull(Reader("idAnswer")), 0, Reader("idAnswer"))
                _Answer.Question.Id = IIf(IsDBNull(Reader("idQuestion")), 0, Reader("idQuestion"))
                _Answer.AnswerText = IIf(IsDBNull(Reader("AnswerText")), "", Reader("AnswerText"))
                _Answer.CorrectAnswer = IIf(IsDBNull(Reader("CorrectAnswer")), False, Reader("CorrectAnswer"))
                _Answer.OutOfUse = IIf(IsDBNull(Reader("OutOfUse")), False, Reader("OutOfUse"))
                _Answer.IncludesVideo = IIf(IsDBNull(Reader("IncludesVideo")), False, Reader("IncludesVideo"))
                _Answer.IncludesAudio = IIf(IsDBNull(Reader("IncludesAudio")), False, Reader("IncludesAudio"))
                _Answer.IncludesImage = IIf(IsDBNull(Reader("IncludesImage")), False, Reader("IncludesImage"))
                _Answer.PairUnion = IIf(IsDBNull(Reader("PairUnion")), 0, Reader("PairUnion"))
                _Answer.Sequence = IIf(IsDBNull(Reader("Sequence")), 0, Reader("Sequence"))
                _Answer.Media = IIf(IsDBNull(Reader("AnswerImage")), "", Reader("AnswerImage"))
                Me.Add(_Answer)
                _Answer = Nothing
            End While
            Reader.Close()
            Reader = Nothing
            Command.Dispose()
            Command = Nothing
            If Connection.State = ConnectionState.Open Then Connection.Close()
            Connection.Dispose()
            Connection = Nothing
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            Reader = Nothing
            If Command IsNot Nothing Then Command.Dispose()
            Command = Nothing
            If Connection IsNot Nothing AndAlso Connection.State = ConnectionState.Open Then Connection.Close()
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
            ' Both overloads use the same .LoadBy label, so the wrapped message does not show
            ' which overload failed.
            Throw New Exception(Me.GetType.ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

#End Region

End Class
