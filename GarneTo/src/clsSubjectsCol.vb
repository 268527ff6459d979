''' <summary>
''' A collection restricted to clsSubject items. It is filled from tblSubject by one of the three
''' loaders, and each loader adds to the current contents.
''' </summary>
Public Class clsSubjectsCol
    Inherits CollectionBase

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only subjects with OutOfUse = FALSE are returned, sorted by name. Every loaded row therefore
    ''' has OutOfUse False.
    ''' </summary>
    Private wpSelectQry As String = " SELECT " & _
                                    "   [idSubject] " & _
                                    " , " & _
                                    "        [SubjectName] " & _
                                    " , " & _
                                    "        [ProportionBasicQuestions] " & _
                                    " , " & _
                                    "        [WeightBasicQuestion] " & _
                                    " , " & _
                                    "        [WaitTimeBasicQuestion] " & _
                                    " , " & _
                                    "        [ProportionIntermediateQuestions] " & _
                                    " , " & _
                                    "        [WeightIntermediateQuestion] " & _
                                    " , " & _
                                    "        [WaitTimeIntermediateQuestion] " & _
                                    " , " & _
                                    "        [ProportionAdvancedQuestions] " & _
                                    " , " & _
                                    "        [WeightAdvancedQuestion] " & _
                                    " , " & _
                                    "        [WaitTimeAdvancedQuestion] " & _
                                    " , " & _
                                    "        [ProportionComplexQuestions] " & _
                                    " , " & _
                                    "        [WeightComplexQuestion] " & _
                                    " , " & _
                                    "        [WaitTimeComplexQuestion] " & _
                                    " , " & _
                                    "        [OutOfUse] " & _
                                    " FROM " & _
                                    "     tblSubject " & _
                                    " WHERE " & _
                                    "    [OutOfUse] = FALSE " & _
                                    " ORDER BY " & _
                                    " [SubjectName] " & _
                                    ""


    ''' <summary>
    ''' An index outside 0..Count-1 throws ArgumentOutOfRangeException. The setter runs OnSet and
    ''' OnValidate, so only clsSubject can be stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsSubject
        Get
            Return CType(List(index), clsSubject)
        End Get
        Set(ByVal value As clsSubject)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position at which the subject was stored.
    ''' </summary>
    Public Function Add(ByVal value As clsSubject) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsSubject) As Integer
        Return (List.IndexOf(value))
    End Function

    ''' <summary>
    ''' CollectionBase throws ArgumentException when the subject is not in the list.
    ''' </summary>
    Public Sub Remove(ByVal value As clsSubject)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsSubject) As Boolean
        Return (List.Contains(Value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The type must match exactly, so a subclass of clsSubject is rejected. A Nothing value
        ' throws NullReferenceException on GetType instead of this ArgumentException.
        If value.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("Value must be of type clsSubject.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("Value must be of type clsSubject.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("newValue must be of type clsSubject.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before insert, set and remove. It overrides the base null check,
    ''' so Nothing fails on GetType rather than with ArgumentNullException.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("value must be of type clsSubject.")
        End If
    End Sub

    ''' <summary>
    ''' Rows are appended to whatever the collection already holds. Calling Load twice without
    ''' clearing duplicates every subject.
    ''' </summary>
    Public Sub Load()

        Dim prmConnection As OleDb.OleDbConnection = New OleDb.OleDbConnection(ConnectionString)

        Dim prmCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(wpSelectQry, prmConnection)

        prmCommand.CommandType = CommandType.Text

        Dim prmDataReader As OleDb.OleDbDataReader


        Try

            prmConnection.Open()

            prmDataReader = prmCommand.ExecuteReader


            While prmDataReader.Read()

                Dim objsubject As clsSubject = New clsSubject
                With objsubject
                    ' Unlike the other loaders, this has no DBNull check. A null idSubject makes
                    ' the conversion throw, and a negative one overflows UInteger.
                    .Id = CType(prmDataReader("idSubject"), UInteger)
                    ' IIf evaluates both branches. That is harmless here because reading a DBNull
                    ' column returns DBNull.Value rather than throwing. Null proportions and
                    ' weights become 0, and null wait times become 1.
                    .SubjectName = IIf(IsDBNull(prmDataReader("SubjectName")), "", prmDataReader("SubjectName"))
                    .ProportionBasicQuestions = IIf(IsDBNull(prmDataReader("ProportionBasicQuestions")), 0, prmDataReader("ProportionBasicQuestions"))
                    .WeightBasicQuestion = IIf(IsDBNull(prmDataReader("WeightBasicQuestion")), 0, prmDataReader("WeightBasicQuestion"))
                    .WaitTimeBasicQuestion = IIf(IsDBNull(prmDataReader("WaitTimeBasicQuestion")), 1, prmDataReader("WaitTimeBasicQuestion"))
                    .ProportionIntermediateQuestions = IIf(IsDBNull(prmDataReader("ProportionIntermediateQuestions")), 0, prmDataReader("ProportionIntermediateQuestions"))
                    .WeightIntermediateQuestion = IIf(IsDBNull(prmDataReader("WeightIntermediateQuestion")), 0, prmDataReader("WeightIntermediateQuestion"))
                    .WaitTimeIntermediateQuestion = IIf(IsDBNull(prmDataReader("WaitTimeIntermediateQuestion")), 1, prmDataReader("WaitTimeIntermediateQuestion"))
                    .ProportionAdvancedQuestions = IIf(IsDBNull(prmDataReader("ProportionAdvancedQuestions")), 0, prmDataReader("ProportionAdvancedQuestions"))
                    .WeightAdvancedQuestion = IIf(IsDBNull(prmDataReader("WeightAdvancedQuestion")), 0, prmDataReader("WeightAdvancedQuestion"))
                    .WaitTimeAdvancedQuestion = IIf(IsDBNull(prmDataReader("WaitTimeAdvancedQuestion")), 1, prmDataReader("WaitTimeAdvancedQuestion"))
                    .ProportionComplexQuestions = IIf(IsDBNull(prmDataReader("ProportionComplexQuestions")), 0, prmDataReader("ProportionComplexQuestions"))
                    .WeightComplexQuestion = IIf(IsDBNull(prmDataReader("WeightComplexQuestion")), 0, prmDataReader("WeightComplexQuestion"))
                    .WaitTimeComplexQuestion = IIf(IsDBNull(prmDataReader("WaitTimeComplexQuestion")), 1, prmDataReader("WaitTimeComplexQuestion"))
                    .OutOfUse = IIf(IsDBNull(prmDataReader("OutOfUse")), False, prmDataReader("OutOfUse"))

                    ' Add runs OnInsert/OnValidate, so the type check happens for every row.
                    Me.Add(objsubject)
                End With

                objsubject = Nothing

            End While

            prmDataReader = Nothing

            prmCommand.Dispose()

            prmConnection.Close()
            prmConnection.Dispose()
            prmConnection = Nothing

        Catch ex As Exception

            prmCommand.Dispose()

            If prmConnection.State = ConnectionState.Open Then prmConnection.Close()
            prmConnection.Dispose()
            prmConnection = Nothing

            ' The original exception is kept as InnerException. The message is prefixed with the
            ' method name.
            Throw New Exception("clsSubjectsCol.Load: " & ex.Message.ToString(), ex)

        End Try

    End Sub

    ''' <summary>
    ''' DISTINCT returns each subject once even when several of the listed questions belong to it.
    ''' Unlike Load, this query does not exclude OutOfUse subjects and has no ORDER BY. Jet/Access
    ''' needs the nested parentheses around each INNER JOIN when more than two tables are joined.
    ''' The {0} slot is filled by String.Format, so any literal brace added to this text must be
    ''' doubled.
    ''' </summary>
    Private wpSelectByListOfQuestions As String = " SELECT DISTINCT " & _
                                                  "                S.[idSubject] " & _
                                                  " , " & _
                                                  "             S.[SubjectName] " & _
                                                  " , " & _
                                                  "             S.[ProportionBasicQuestions] " & _
                                                  " , " & _
                                                  "             S.[WeightBasicQuestion] " & _
                                                  " , " & _
                                                  "             S.[WaitTimeBasicQuestion] " & _
                                                  " , " & _
                                                  "             S.[ProportionIntermediateQuestions] " & _
                                                  " , " & _
                                                  "             S.[WeightIntermediateQuestion] " & _
                                                  " , " & _
                                                  "             S.[WaitTimeIntermediateQuestion] " & _
                                                  " , " & _
                                                  "             S.[ProportionAdvancedQuestions] " & _
                                                  " , " & _
                                                  "             S.[WeightAdvancedQuestion] " & _
                                                  " , " & _
                                                  "             S.[WaitTimeAdvancedQuestion] " & _
                                                  " , " & _
                                                  "             S.[ProportionComplexQuestions] " & _
                                                  " , " & _
                                                  "             S.[WeightComplexQuestion] " & _
                                                  " , " & _
                                                  "             S.[WaitTimeComplexQuestion] " & _
                                                  " , " & _
                                                  "             S.[OutOfUse] " & _
                                                  " FROM " & _
                                                  "      ((( tblSubject As S " & _
                                                  " INNER JOIN " & _
                                                  "    tblTheme As T ON T.[idSubject] = S.[idSubject] ) " & _
                                                  " INNER JOIN " & _
                                                  "    tblSubTheme As ST ON ST.[idTheme] = T.[idTheme] ) " & _
                                                  " INNER JOIN " & _
                                                  "    tblQuestion As Q ON Q.[idSubTheme] = ST.[idSubTheme] ) " & _
                                                  " WHERE " & _
                                                  "         {0} "

    ''' <summary>
    ''' Each entry must be convertible to String and then to Long. Matching subjects are appended to
    ''' the collection without clearing it first.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestion As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestion.Count = 0 Then Exit Sub

        Dim prmConnection As OleDb.OleDbConnection = Nothing

        Dim prmCommand As OleDb.OleDbCommand = Nothing

        Dim prmDataReader As OleDb.OleDbDataReader = Nothing

        Dim prmWhere As String = " Q.[idQuestion] In ("

        Dim objsubject As clsSubject = Nothing

        Dim prmHQL As String = ""
        Try

            For Each prmId As String In prmidsQuestion

                ' Each entry is converted to Long before it is written into the SQL text, so only
                ' digits reach the IN list. A non-numeric entry throws here before any connection
                ' is opened.
                prmWhere += CLng(prmId).ToString() & ", "

            Next

            ' Worked example: for ids 5 and 7 the text is " Q.[idQuestion] In (5, 7, ", trimming
            ' gives "Q.[idQuestion] In (5, 7," and dropping the last character removes the
            ' trailing comma, so the next line yields "Q.[idQuestion] In (5, 7)".
            prmWhere = Trim(prmWhere).Remove(Len(Trim(prmWhere)) - 1)

            prmWhere += ")"

            prmHQL = wpSelectByListOfQuestions

            prmHQL = String.Format(prmHQL, prmWhere)


            prmConnection = New OleDb.OleDbConnection(ConnectionString)

            prmCommand = New OleDb.OleDbCommand(prmHQL, prmConnection)

            prmCommand.CommandType = CommandType.Text

            prmConnection.Open()

            prmDataReader = prmCommand.ExecuteReader

            While prmDataReader.Read()

                objsubject = New clsSubject
                With objsubject

                    ' A null idSubject becomes 0, which cannot be told apart from a real id 0.
                    .Id = CType(IIf(IsDBNull(prmDataReader("idSubject")), 0, prmDataReader("idSubject")), UInteger)
                    .SubjectName = IIf(IsDBNull(prmDataReader("SubjectName")), "", prmDataReader("SubjectName"))
                    .ProportionBasicQuestions = IIf(IsDBNull(prmDataReader("ProportionBasicQuestions")), 0, prmDataReader("ProportionBasicQuestions"))
                    .WeightBasicQuestion = IIf(IsDBNull(prmDataReader("WeightBasicQuestion")), 0, prmDataReader("WeightBasicQuestion"))
                    .WaitTimeBasicQuestion = IIf(IsDBNull(prmDataReader("WaitTimeBasicQuestion")), 1, prmDataReader("WaitTimeBasicQuestion"))
                    .ProportionIntermediateQuestions = IIf(IsDBNull(prmDataReader("ProportionIntermediateQuestions")), 0, prmDataReader("ProportionIntermediateQuestions"))
                    .WeightIntermediateQuestion = IIf(IsDBNull(prmDataReader("WeightIntermediateQuestion")), 0, prmDataReader("WeightIntermediateQuestion"))
                    .WaitTimeIntermediateQuestion = IIf(IsDBNull(prmDataReader("WaitTimeIntermediateQuestion")), 1, prmDataReader("WaitTimeIntermediateQuestion"))
                    .ProportionAdvancedQuestions = IIf(IsDBNull(prmDataReader("ProportionAdvancedQuestions")), 0, prmDataReader("ProportionAdvancedQuestions"))
                    .WeightAdvancedQuestion = IIf(IsDBNull(prmDataReader("WeightAdvancedQuestion")), 0, prmDataReader("WeightAdvancedQuestion"))
                    .WaitTimeAdvancedQuestion = IIf(IsDBNull(prmDataReader("WaitTimeAdvancedQuestion")), 1, prmDataReader("WaitTimeAdvancedQuestion"))
                    .ProportionComplexQuestions = IIf(IsDBNull(prmDataReader("ProportionComplexQuestions")), 0, prmDataReader("ProportionComplexQuestions"))
                    .WeightComplexQuestion = IIf(IsDBNull(prmDataReader("WeightComplexQuestion")), 0, prmDataReader("WeightComplexQuestion"))
                    .WaitTimeComplexQuestion = IIf(IsDBNull(prmDataReader("WaitTimeComplexQuestion")), 1, prmDataReader("WaitTimeComplexQuestion"))
                    .OutOfUse = IIf(IsDBNull(prmDataReader("OutOfUse")), False, prmDataReader("OutOfUse"))


                    Me.Add(objsubject)
                End With
                objsubject = Nothing

            End While

            prmDataReader.Close()
            prmDataReader = Nothing

            prmCommand.Dispose()
            prmCommand = Nothing

            ' Closing the connection here also ends its use by the reader and command that were
            ' released above.
            If prmConnection.State = ConnectionState.Open Then prmConnection.Close()

            prmConnection = Nothing

        Catch ex As Exception
            prmDataReader = Nothing

            prmCommand = Nothing

            If prmConnection IsNot Nothing AndAlso prmConnection.State = ConnectionState.Open Then prmConnection.Close()

            prmConnection = Nothing

            ' The message prefix uses the runtime type name, so a subclass reports its own name.
            Throw New Exception(Me.[GetType]().ToString() & ".LoadByidQuestionList: " & ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Like the subject-list query this has a {0} slot for String.Format, but it has no OutOfUse
    ''' filter and no ORDER BY. The caller's WHERE text decides which rows come back.
    ''' </summary>
    Private wpSelectBy As String = " SELECT " & _
                                   "    [idSubject] " & _
                                   " , " & _
                                   "         [SubjectName] " & _
                                   " , " & _
                                   "         [ProportionBasicQuestions] " & _
                                   " , " & _
                                   "         [WeightBasicQuestion] " & _
                                   " , " & _
                                   "         [WaitTimeBasicQuestion] " & _
                                   " , " & _
                                   "         [ProportionIntermediateQuestions] " & _
                                   " , " & _
                                   "         [WeightIntermediateQuestion] " & _
                                   " , " & _
                                   "         [WaitTimeIntermediateQuestion] " & _
                                   " , " & _
                                   "         [ProportionAdvancedQuestions] " & _
                                   " , " & _
                                   "         [WeightAdvancedQuestion] " & _
                                   " , " & _
                                   "         [WaitTimeAdvancedQuestion] " & _
                                   " , " & _
                                   "         [ProportionComplexQuestions] " & _
                                   " , " & _
                                   "         [WeightComplexQuestion] " & _
                                   " , " & _
                                   "         [WaitTimeComplexQuestion] " & _
                                   " , " & _
                                   "         [OutOfUse] " & _
                                   " FROM " & _
                                   "      tblSubject " & _
                                   " WHERE " & _
                                   "     {0} "


    ''' <summary>
    ''' The name is passed as a parameter, so its text never becomes part of the SQL. The match is
    ''' on the whole name, and out-of-use subjects are included.
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubjectName As String)

        Dim prmConnection As OleDb.OleDbConnection = Nothing
        Dim prmCommand As OleDb.OleDbCommand = Nothing
        Dim prmDataReader As OleDb.OleDbDataReader = Nothing

        Dim objSubjectTemp As clsSubject
        ' " 1 = 1 " is always true, so every further condition can be appended with a leading AND.
        Dim prmWhere As String = " 1 = 1 "
        Dim prmHQL As String = ""
        Try

            prmWhere += " AND SubjectName = ?"

            prmHQL = wpSelectBy

            prmHQL = String.Format(prmHQL, prmWhere)

            prmConnection = New OleDb.OleDbConnection(ConnectionString)
            prmCommand = New OleDb.OleDbCommand(prmHQL, prmConnection)
            ' OLE DB parameters are positional. The name "?" is ignored, and parameters must be
            ' added in the same order as the ? marks in the query text.
            prmCommand.Parameters.AddWithValue("?", prmSubjectName)

            prmConnection.Open()

            ' Setting the command type after Open is fine, because it only has to be set before
            ' ExecuteReader.
            prmCommand.CommandType = CommandType.Text

            prmDataReader = prmCommand.ExecuteReader

            While prmDataReader.Read()

                objSubjectTemp = New clsSubject
                With objSubjectTemp

                    .Id = CType(IIf(IsDBNull(prmDataReader("idSubject")), 0, prmDataReader("idSubject")), UInteger)
                    .SubjectName = IIf(IsDBNull(prmDataReader("SubjectName")), "", prmDataReader("SubjectName"))
                    .ProportionBasicQuestions = IIf(IsDBNull(prmDataReader("ProportionBasicQuestions")), 0, prmDataReader("ProportionBasicQuestions"))
                    .WeightBasicQuestion = IIf(IsDBNull(prmDataReader("WeightBasicQuestion")), 0, prmDataReader("WeightBasicQuestion"))
                    .WaitTimeBasicQuestion = IIf(IsDBNull(prmDataReader("WaitTimeBasicQuestion")), 1, prmDataReader("WaitTimeBasicQuestion"))
                    .ProportionIntermediateQuestions = IIf(IsDBNull(prmDataReader("ProportionIntermediateQuestions")), 0, prmDataReader("ProportionIntermediateQuestions"))
                    .WeightIntermediateQuestion = IIf(IsDBNull(prmDataReader("WeightIntermediateQuestion")), 0, prmDataReader("WeightIntermediateQuestion"))
                    .WaitTimeIntermediateQuestion = IIf(IsDBNull(prmDataReader("WaitTimeIntermediateQuestion")), 1, prmDataReader("WaitTimeIntermediateQuestion"))
                    .ProportionAdvancedQuestions = IIf(IsDBNull(prmDataReader("ProportionAdvancedQuestions")), 0, prmDataReader("ProportionAdvancedQuestions"))
                    .WeightAdvancedQuestion = IIf(IsDBNull(prmDataReader("WeightAdvancedQuestion")), 0, prmDataReader("WeightAdvancedQuestion"))
                    .WaitTimeAdvancedQuestion = IIf(IsDBNull(prmDataReader("WaitTimeAdvancedQuestion")), 1, prmDataReader("WaitTimeAdvancedQuestion"))
                    .ProportionComplexQuestions = IIf(IsDBNull(prmDataReader("ProportionComplexQuestions")), 0, prmDataReader("ProportionComplexQuestions"))
                    .WeightComplexQuestion = IIf(IsDBNull(prmDataReader("WeightComplexQuestion")), 0, prmDataReader("WeightComplexQuestion"))
                    .WaitTimeComplexQuestion = IIf(IsDBNull(prmDataReader("WaitTimeComplexQuestion")), 1, prmDataReader("WaitTimeComplexQuestion"))
                    .OutOfUse = IIf(IsDBNull(prmDataReader("OutOfUse")), False, prmDataReader("OutOfUse"))


                    Me.Add(objSubjectTemp)

                End With
                objSubjectTemp = Nothing
            End While

            prmDataReader.Close()
            prmDataReader = Nothing

            prmCommand.Dispose()
            prmCommand = Nothing

            ' The state check avoids calling Close on a connection that never opened, and Dispose
            ' follows so the pooled connection is released.
            If prmConnection.State = ConnectionState.Open Then prmConnection.Close()
            prmConnection.Dispose()
            prmConnection = Nothing

        Catch ex As Exception

            If prmCommand IsNot Nothing Then prmCommand.Dispose()
            prmCommand = Nothing

            If prmConnection IsNot Nothing AndAlso prmConnection.State = ConnectionState.Open Then prmConnection.Close()
            If prmConnection IsNot Nothing Then prmConnection.Dispose()
            prmConnection = Nothing

            Throw New Exception(Me.[GetType]().ToString() & ".LoadBy: " & ex.Message, ex)

        End Try

    End Sub

End Class
