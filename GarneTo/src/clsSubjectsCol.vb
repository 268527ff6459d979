''' <summary>
''' Holds clsSubject objects in a typed list and fills it from the tblSubject table through OLE DB.
''' The three loaders share one pattern. Each builds SELECT text and opens a connection from
''' ConnectionString. It then reads each row into a new clsSubject, using defaults for DBNull
''' columns, and appends it with Add. Load takes subjects whose OutOfUse flag is false, in name
''' order; LoadByidQuestionList takes the distinct subjects reached from a set of question ids;
''' LoadBy takes subjects with a given name. No loader clears the list first, so successive calls
''' accumulate rows, and the CollectionBase hooks refuse any item whose runtime type is not exactly
''' clsSubject.
''' </summary>
Public Class clsSubjectsCol
    Inherits CollectionBase

    ''' <summary>
    ''' The collection starts empty and is filled by Add, the indexer or one of the loaders.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Query used by Load. It returns only rows whose OutOfUse is FALSE, which also excludes NULL
    ''' flags, sorted by SubjectName. Load reads the columns by name, so the names here must match
    ''' the strings used with the reader.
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
    ''' Typed access over the inherited List. An index outside 0 to Count - 1 raises the list's
    ''' out-of-range error, and assigning runs OnValidate and OnSet before the slot is replaced.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsSubject
        Get
            ' List hands back Object, so the cast is needed; it holds for every stored item
            ' because the hooks admit nothing but clsSubject.
            Return CType(List(index), clsSubject)
        End Get
        Set(ByVal value As clsSubject)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position of the appended item; OnValidate and OnInsert run first, so
    ''' a value of the wrong type raises ArgumentException and nothing is added.
    ''' </summary>
    Public Function Add(ByVal value As clsSubject) As Integer
        Return (List.Add(value))
    End Function

    ''' <summary>
    ''' Returns -1 when the item is absent; the search compares each element with Equals.
    ''' </summary>
    Public Function indexof(ByVal value As clsSubject) As Integer
        Return (List.IndexOf(value))
    End Function

    ''' <summary>
    ''' CollectionBase raises ArgumentException when the item is not in the list; if the same
    ''' subject was added twice, only the first occurrence is removed.
    ''' </summary>
    Public Sub Remove(ByVal value As clsSubject)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsSubject) As Boolean
        Return (List.Contains(Value))
    End Function

    ''' <summary>
    ''' Runs before Add inserts a value. Comparing Type objects with IsNot demands the exact
    ''' clsSubject type, so an instance of a derived class is refused as well.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The string must match the full name of clsSubject, namespace included; renaming either
        ' one changes what this test accepts.
        If value.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("Value must be of type clsSubject.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Runs during Remove once the item has been found, repeating the type test that OnValidate
    ''' made on the same value.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("Value must be of type clsSubject.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Runs when the indexer replaces an item; only the incoming value is tested, since the
    ''' outgoing one passed the same test on insert.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("newValue must be of type clsSubject.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before the insert, set and remove hooks, so a wrong type is
    ''' refused here first; Nothing is refused too, because calling GetType on it throws.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot Type.GetType("GarneTo.clsSubject") Then
            Throw New ArgumentException("value must be of type clsSubject.")
        End If
    End Sub

    ''' <summary>
    ''' Appends every subject not marked out of use, in name order, to what the collection already
    ''' holds. If any step fails, rows read so far stay in the list and the error is rethrown with
    ''' the method name prefixed.
    ''' </summary>
    Public Sub Load()

        Dim objConnection As OleDb.OleDbConnection = New OleDb.OleDbConnection(ConnectionString)

        ' The command text has no placeholders, so no parameters are added.
        Dim objCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(wpSelectQry, objConnection)

        objCommand.CommandType = CommandType.Text

        Dim objDataReader As OleDb.OleDbDataReader


        Try

            objConnection.Open()

            objDataReader = objCommand.ExecuteReader


            ' Read returns False after the last row, so an empty table leaves the collection
            ' unchanged.
            While objDataReader.Read()

                Dim objsubject As clsSubject = New clsSubject
                With objsubject
                    ' Unlike the other columns and the other loaders, the key has no DBNull
                    ' fallback. A DBNull or a value outside the UInteger range, such as a negative
                    ' number, throws and lands in the Catch.
                    .Id = CType(objDataReader("idSubject"), UInteger)
                    ' IIf evaluates both branches and returns Object, which is then converted to
                    ' the property type; DBNull text becomes an empty string.
                    .SubjectName = IIf(IsDBNull(objDataReader("SubjectName")), "", objDataReader("SubjectName"))
                    ' DBNull proportions and weights default to 0 at each of the four levels.
                    .ProportionBasicQuestions = IIf(IsDBNull(objDataReader("ProportionBasicQuestions")), 0, objDataReader("ProportionBasicQuestions"))
                    .WeightBasicQuestion = IIf(IsDBNull(objDataReader("WeightBasicQuestion")), 0, objDataReader("WeightBasicQuestion"))
                    ' DBNull wait times default to 1 rather than 0 at each of the four levels.
                    .WaitTimeBasicQuestion = IIf(IsDBNull(objDataReader("WaitTimeBasicQuestion")), 1, objDataReader("WaitTimeBasicQuestion"))
                    .ProportionIntermediateQuestions = IIf(IsDBNull(objDataReader("ProportionIntermediateQuestions")), 0, objDataReader("ProportionIntermediateQuestions"))
                    .WeightIntermediateQuestion = IIf(IsDBNull(objDataReader("WeightIntermediateQuestion")), 0, objDataReader("WeightIntermediateQuestion"))
                    .WaitTimeIntermediateQuestion = IIf(IsDBNull(objDataReader("WaitTimeIntermediateQuestion")), 1, objDataReader("WaitTimeIntermediateQuestion"))
                    .ProportionAdvancedQuestions = IIf(IsDBNull(objDataReader("ProportionAdvancedQuestions")), 0, objDataReader("ProportionAdvancedQuestions"))
                    .WeightAdvancedQuestion = IIf(IsDBNull(objDataReader("WeightAdvancedQuestion")), 0, objDataReader("WeightAdvancedQuestion"))
                    .WaitTimeAdvancedQuestion = IIf(IsDBNull(objDataReader("WaitTimeAdvancedQuestion")), 1, objDataReader("WaitTimeAdvancedQuestion"))
                    .ProportionComplexQuestions = IIf(IsDBNull(objDataReader("ProportionComplexQuestions")), 0, objDataReader("ProportionComplexQuestions"))
                    .WeightComplexQuestion = IIf(IsDBNull(objDataReader("WeightComplexQuestion")), 0, objDataReader("WeightComplexQuestion"))
                    .WaitTimeComplexQuestion = IIf(IsDBNull(objDataReader("WaitTimeComplexQuestion")), 1, objDataReader("WaitTimeComplexQuestion"))
                    ' Because the query filters on OutOfUse = FALSE, this reads False for every
                    ' row Load receives.
                    .OutOfUse = IIf(IsDBNull(objDataReader("OutOfUse")), False, objDataReader("OutOfUse"))

                    ' Going through Add means the type hooks run for each row.
                    Me.Add(objsubject)
                End With

                ' Clearing the local leaves the stored item alone; the list keeps its own
                ' reference.
                objsubject = Nothing

            End While

            objDataReader = Nothing

            objCommand.Dispose()

            objConnection.Close()
            objConnection.Dispose()
            objConnection = Nothing

        Catch ex As Exception

            ' objCommand is created before the Try, so it exists here. The connection may never
            ' have opened, hence the state test before Close.
            objCommand.Dispose()

            If objConnection.State = ConnectionState.Open Then objConnection.Close()
            objConnection.Dispose()
            objConnection = Nothing

            ' The caught exception is kept as InnerException, so its stack trace survives the
            ' wrap.
            Throw New Exception("clsSubjectsCol.Load: " & ex.Message.ToString(), ex)

        End Try

    End Sub

    ''' <summary>
    ''' Template for LoadByidQuestionList, with {0} taking the WHERE condition. The nested joins
    ''' walk subject to theme to subtheme to question. DISTINCT collapses a subject reached through
    ''' several questions into one row. Unlike wpSelectQry, this has no OutOfUse filter and no ORDER
    ''' BY.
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
    ''' Appends the subjects that own any of the given question ids. Each element is converted to
    ''' String and then to Long, and only those numbers reach the SQL text. For example, "12" works,
    ''' and "abc" throws before any connection is opened.
    ''' </summary>
    Public Sub LoadByidQuestionList(ByVal prmidsQuestion As ArrayList)
        ' An empty list loads nothing, since an empty In list is not valid SQL.
        If prmidsQuestion.Count = 0 Then Exit Sub

        ' Declared Nothing before the Try so the Catch can tell whether the connection was ever
        ' created.
        Dim objConnection As OleDb.OleDbConnection = Nothing

        Dim objCommand As OleDb.OleDbCommand = Nothing

        Dim objDataReader As OleDb.OleDbDataReader = Nothing

        Dim strWhere As String = " Q.[idQuestion] In ("

        Dim objsubject As clsSubject = Nothing

        Dim strSQL As String = ""
        Try

            For Each prmId As String In prmidsQuestion

                ' CLng rounds fractional text, so "5.6" becomes 6. Text that is not numeric throws
                ' into the Catch.
                strWhere += CLng(prmId).ToString() & ", "

            Next

            ' Worked example: for ids 5 and 7 the text is " Q.[idQuestion] In (5, 7, ", trimming
            ' gives "Q.[idQuestion] In (5, 7," and dropping the last character removes the
            ' trailing comma, so the next line yields "Q.[idQuestion] In (5, 7)".
            strWhere = Trim(strWhere).Remove(Len(Trim(strWhere)) - 1)

            ' Closes the In list that the trimming above left open.
            strWhere += ")"

            strSQL = wpSelectByListOfQuestions

            ' Puts the condition into the {0} slot. The template holds no other braces, so Format
            ' changes nothing else.
            strSQL = String.Format(strSQL, strWhere)


            ' The connection is created only after the SQL text is complete, so a bad id never
            ' opens one.
            objConnection = New OleDb.OleDbConnection(ConnectionString)

            objCommand = New OleDb.OleDbCommand(strSQL, objConnection)

            objCommand.CommandType = CommandType.Text

            objConnection.Open()

            objDataReader = objCommand.ExecuteReader

            ' One row per distinct subject; when no question matches, the loop body never runs.
            While objDataReader.Read()

                objsubject = New clsSubject
                With objsubject

                    ' Here the key falls back to 0 on DBNull before the UInteger conversion.
                    .Id = CType(IIf(IsDBNull(objDataReader("idSubject")), 0, objDataReader("idSubject")), UInteger)
                    .SubjectName = IIf(IsDBNull(objDataReader("SubjectName")), "", objDataReader("SubjectName"))
                    .ProportionBasicQuestions = IIf(IsDBNull(objDataReader("ProportionBasicQuestions")), 0, objDataReader("ProportionBasicQuestions"))
                    .WeightBasicQuestion = IIf(IsDBNull(objDataReader("WeightBasicQuestion")), 0, objDataReader("WeightBasicQuestion"))
                    .WaitTimeBasicQuestion = IIf(IsDBNull(objDataReader("WaitTimeBasicQuestion")), 1, objDataReader("WaitTimeBasicQuestion"))
                    .ProportionIntermediateQuestions = IIf(IsDBNull(objDataReader("ProportionIntermediateQuestions")), 0, objDataReader("ProportionIntermediateQuestions"))
                    .WeightIntermediateQuestion = IIf(IsDBNull(objDataReader("WeightIntermediateQuestion")), 0, objDataReader("WeightIntermediateQuestion"))
                    .WaitTimeIntermediateQuestion = IIf(IsDBNull(objDataReader("WaitTimeIntermediateQuestion")), 1, objDataReader("WaitTimeIntermediateQuestion"))
                    .ProportionAdvancedQuestions = IIf(IsDBNull(objDataReader("ProportionAdvancedQuestions")), 0, objDataReader("ProportionAdvancedQuestions"))
                    .WeightAdvancedQuestion = IIf(IsDBNull(objDataReader("WeightAdvancedQuestion")), 0, objDataReader("WeightAdvancedQuestion"))
                    .WaitTimeAdvancedQuestion = IIf(IsDBNull(objDataReader("WaitTimeAdvancedQuestion")), 1, objDataReader("WaitTimeAdvancedQuestion"))
                    .ProportionComplexQuestions = IIf(IsDBNull(objDataReader("ProportionComplexQuestions")), 0, objDataReader("ProportionComplexQuestions"))
                    .WeightComplexQuestion = IIf(IsDBNull(objDataReader("WeightComplexQuestion")), 0, objDataReader("WeightComplexQuestion"))
                    .WaitTimeComplexQuestion = IIf(IsDBNull(objDataReader("WaitTimeComplexQuestion")), 1, objDataReader("WaitTimeComplexQuestion"))
                    ' Without the OutOfUse filter, subjects marked out of use are returned too, so
                    ' this can be True.
                    .OutOfUse = IIf(IsDBNull(objDataReader("OutOfUse")), False, objDataReader("OutOfUse"))


                    Me.Add(objsubject)
                End With
                objsubject = Nothing

            End While

            ' The reader is closed before the command is disposed and the connection closed.
            objDataReader.Close()
            objDataReader = Nothing

            objCommand.Dispose()
            objCommand = Nothing

            If objConnection.State = ConnectionState.Open Then objConnection.Close()

            objConnection = Nothing

        Catch ex As Exception
            ' Failures from CLng happen before the connection exists, which is why the test below
            ' checks for Nothing before reading State.
            objDataReader = Nothing

            objCommand = Nothing

            If objConnection IsNot Nothing AndAlso objConnection.State = ConnectionState.Open Then objConnection.Close()

            objConnection = Nothing

            ' The prefix uses the runtime type's full name, so a subclass would report its own
            ' name, followed by the method name and the original message.
            Throw New Exception(Me.[GetType]().ToString() & ".LoadByidQuestionList: " & ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' Template for LoadBy, whose {0} holds the whole WHERE body. With no OutOfUse filter and no
    ''' ORDER BY, rows arrive in whatever order the database returns them.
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
    ''' Appends subjects whose SubjectName equals prmSubjectName. The name is bound as a parameter,
    ''' so quotes inside it need no escaping. Out-of-use subjects match as well, and each row
    ''' sharing the name is added separately.
    ''' </summary>
    Public Sub LoadBy(ByVal prmSubjectName As String)

        Dim objConnection As OleDb.OleDbConnection = Nothing
        Dim objCommand As OleDb.OleDbCommand = Nothing
        Dim objDataReader As OleDb.OleDbDataReader = Nothing

        Dim objSubjectTemp As clsSubject
        ' 1 = 1 is always true, so each condition can be appended with a leading AND. The final
        ' text is " 1 = 1  AND SubjectName = ?".
        Dim strWhere As String = " 1 = 1 "
        Dim strSQL As String = ""
        Try

            strWhere += " AND SubjectName = ?"

            strSQL = wpSelectBy

            strSQL = String.Format(strSQL, strWhere)

            objConnection = New OleDb.OleDbConnection(ConnectionString)
            objCommand = New OleDb.OleDbCommand(strSQL, objConnection)
            ' OLE DB binds ? placeholders by position, not by the name given here. Parameters must
            ' be added in the order their ? marks appear in the text.
            objCommand.Parameters.AddWithValue("?", prmSubjectName)

            objConnection.Open()

            ' Setting CommandType after Open is fine, since it only matters when ExecuteReader
            ' runs.
            objCommand.CommandType = CommandType.Text

            objDataReader = objCommand.ExecuteReader

            While objDataReader.Read()

                objSubjectTemp = New clsSubject
                With objSubjectTemp

                    ' As in LoadByidQuestionList, a DBNull key becomes 0 before the UInteger
                    ' conversion.
                    .Id = CType(IIf(IsDBNull(objDataReader("idSubject")), 0, objDataReader("idSubject")), UInteger)
                    .SubjectName = IIf(IsDBNull(objDataReader("SubjectName")), "", objDataReader("SubjectName"))
                    .ProportionBasicQuestions = IIf(IsDBNull(objDataReader("ProportionBasicQuestions")), 0, objDataReader("ProportionBasicQuestions"))
                    .WeightBasicQuestion = IIf(IsDBNull(objDataReader("WeightBasicQuestion")), 0, objDataReader("WeightBasicQuestion"))
                    .WaitTimeBasicQuestion = IIf(IsDBNull(objDataReader("WaitTimeBasicQuestion")), 1, objDataReader("WaitTimeBasicQuestion"))
                    .ProportionIntermediateQuestions = IIf(IsDBNull(objDataReader("ProportionIntermediateQuestions")), 0, objDataReader("ProportionIntermediateQuestions"))
                    .WeightIntermediateQuestion = IIf(IsDBNull(objDataReader("WeightIntermediateQuestion")), 0, objDataReader("WeightIntermediateQuestion"))
                    .WaitTimeIntermediateQuestion = IIf(IsDBNull(objDataReader("WaitTimeIntermediateQuestion")), 1, objDataReader("WaitTimeIntermediateQuestion"))
                    .ProportionAdvancedQuestions = IIf(IsDBNull(objDataReader("ProportionAdvancedQuestions")), 0, objDataReader("ProportionAdvancedQuestions"))
                    .WeightAdvancedQuestion = IIf(IsDBNull(objDataReader("WeightAdvancedQuestion")), 0, objDataReader("WeightAdvancedQuestion"))
                    .WaitTimeAdvancedQuestion = IIf(IsDBNull(objDataReader("WaitTimeAdvancedQuestion")), 1, objDataReader("WaitTimeAdvancedQuestion"))
                    .ProportionComplexQuestions = IIf(IsDBNull(objDataReader("ProportionComplexQuestions")), 0, objDataReader("ProportionComplexQuestions"))
                    .WeightComplexQuestion = IIf(IsDBNull(objDataReader("WeightComplexQuestion")), 0, objDataReader("WeightComplexQuestion"))
                    .WaitTimeComplexQuestion = IIf(IsDBNull(objDataReader("WaitTimeComplexQuestion")), 1, objDataReader("WaitTimeComplexQuestion"))
                    .OutOfUse = IIf(IsDBNull(objDataReader("OutOfUse")), False, objDataReader("OutOfUse"))


                    Me.Add(objSubjectTemp)

                End With
                objSubjectTemp = Nothing
            End While

            ' Reader, command and connection are released in that order once all rows are read.
            objDataReader.Close()
            objDataReader = Nothing

            objCommand.Dispose()
            objCommand = Nothing

            If objConnection.State = ConnectionState.Open Then objConnection.Close()
            objConnection.Dispose()
            objConnection = Nothing

        Catch ex As Exception

            ' Any step may have failed, including construction, so both objects are tested for
            ' Nothing before cleanup.
            If objCommand IsNot Nothing Then objCommand.Dispose()
            objCommand = Nothing

            If objConnection IsNot Nothing AndAlso objConnection.State = ConnectionState.Open Then objConnection.Close()
            If objConnection IsNot Nothing Then objConnection.Dispose()
            objConnection = Nothing

            ' The original exception travels as InnerException, with the runtime type name and
            ' method prefixed to its message.
            Throw New Exception(Me.[GetType]().ToString() & ".LoadBy: " & ex.Message, ex)

        End Try

    End Sub

End Class
