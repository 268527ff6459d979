''' <summary>
''' Holds a typed list of clsHistoryExam records and fills it from the tblHistoryExam table through
''' OleDb. Load reads every row, while LoadBy builds a WHERE clause from filter values that the
''' write-only properties stored earlier, so those properties must be set before LoadBy is called
''' with the matching flags. Both loaders share one SELECT text, open their own connection, turn
''' each database null into a default (0, empty string, False or 1 January 1900) and append one new
''' object per row through Add. The CollectionBase hooks reject any element whose runtime type is
''' not exactly clsHistoryExam, so stores made through List go through that check.
''' </summary>
Public Class clsHistoryExamsCol
    Inherits CollectionBase

    ''' <summary>
    ''' Base query shared by Load and LoadBy. It has no WHERE, so LoadBy can append one. Rows are
    ''' read by column name, so the order here does not matter. Any column read in the loaders must
    ''' appear here, or the reader's Item lookup fails. Dummy03 is the column copied into Result and
    ''' filtered by the Result settings.
    ''' </summary>
    Private wpSqlAccessSelectAll As String = " SELECT " + "[idExam] " + _
      " ,[idSchool] " + _
      " ,[idClass] " + _
      " ,[idStudent] " + _
      " ,[TAG] " + _
      " ,[EvaluationFormatType] " + _
      " ,[ExamTitle] " + _
      " ,[GenerationDate] " + _
      " ,[ApplyDate] " + _
      " ,[ValidStartTime] " + _
      " ,[ValidEndTime] " + _
      " ,[ExamGenerationType] " + _
      " ,[ExamFormatType] " + _
      " ,[TimeLimitType] " + _
      " ,[TimeLimit]  " + _
      " ,[Origin] " + _
      " ,[StartTime] " + _
      " ,[EndTime] " + _
      " ,[KeyWord] " + _
      " ,[SeeFinalEvaluation] " + _
      " ,[ExamWelcomeMessage] " + _
      " ,[ExamWelcomeMessage2] " + _
      " ,[ExamEndingMessage] " + _
      " ,[QuizTemplate] " + _
      " ,[OnTheNet] " + _
      " ,[Answered] " + _
      " ,[Subject] " + _
      " ,[Theme] " + _
      " ,[StudentName] " + _
      " ,[StudentControlNumber] " + _
      " ,[StudentEmail] " + _
      " ,[SchoolName] " + _
      " ,[InstructorName] " + _
      " ,[InstructionsTrueFalse] " + _
      " ,[InstructionsYesNo] " + _
      " ,[InstructionsMch1] " + _
      " ,[InstructionsMchN] " + _
      " ,[InstructionsOpen] " + _
      " ,[InstructionsEssay] " + _
      " ,[InstructionsComplete] " + _
      " ,[InstructionsMatching] " + _
      " ,[InstructionsSequence] " + _
      " ,[InstructionsUnderstanding] " + _
      " ,[InstructionsOpenFormula] " + _
      " ,[InstructionsMchFormula] " + _
      " ,[Dummy03]" + _
      " FROM tblHistoryExam "
    ''' <summary>
    ''' Filter criteria read only by LoadBy, each one only when its matching flag argument is True.
    ''' They keep their defaults until the write-only properties below change them, and they stay
    ''' set across calls.
    ''' </summary>
    Private wpExamTitle As String = ""
    Private wpidStudent As UInt32 = 0
    ''' <summary>
    ''' Both ends of each date range default to 1 January 1900. Turning on a date filter without
    ''' setting them therefore matches only rows holding that exact value, since BETWEEN includes
    ''' both ends.
    ''' </summary>
    Private wpGenerationDateFROM As Date = "01-01-1900"
    Private wpGenerationDateTO As Date = "01-01-1900"
    Private wpApplyDateFROM As Date = "01-01-1900"
    Private wpApplyDateTO As Date = "01-01-1900"
    Private wpidClass As UInt32 = 0
    Private wpEvaluationFormatType As Byte = 0
    Private wpSeeFinalEvaluation As Boolean = False
    Private wpTAG As String = ""
    Private wpAnswered As Boolean = False
    Private wpidSchool As UInt32 = 0
    ''' <summary>
    ''' Result is an exact-match value for Dummy03. ValueResult1 and ValueResult2 are the lower and
    ''' upper ends of the Dummy03 range used by the between-results filter.
    ''' </summary>
    Private wpResult As Double = 0
    Private wpValueResult1 As Double = 0
    Private wpValueResult2 As Double = 0

    ''' <summary>
    ''' Typed indexer over the inner list. The stored Object is converted to clsHistoryExam on
    ''' return, and an index outside 0 to Count-1 raises the list's ArgumentOutOfRangeException.
    ''' Assigning goes through OnValidate and then OnSet.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsHistoryExam
        Get
            Return List(index)
        End Get
        Set(ByVal value As clsHistoryExam)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position of the new item. OnValidate and OnInsert run first, so a
    ''' value of the wrong type is refused before anything is stored.
    ''' </summary>
    Public Function Add(ByVal value As clsHistoryExam) As Integer
        Return (List.Add(value))
    End Function

    ''' <summary>
    ''' Returns -1 when the item is not present. Matching uses the element's Equals.
    ''' </summary>
    Public Function indexof(ByVal value As clsHistoryExam) As Integer
        Return (List.IndexOf(value))
    End Function

    ''' <summary>
    ''' CollectionBase throws ArgumentException when the item is not in the list, so callers
    ''' removing an item that may be absent need to check Contains first.
    ''' </summary>
    Public Sub Remove(ByVal value As clsHistoryExam)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsHistoryExam) As Boolean
        Return (List.Contains(Value))
    End Function

    ''' <summary>
    ''' Compares the exact runtime type with the type resolved from the name GarneTo.clsHistoryExam.
    ''' Even a class derived from clsHistoryExam is therefore refused.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, _
       ByVal value As Object)
        If value.GetType() IsNot System.Type.GetType( _
           "GarneTo.clsHistoryExam") Then
            Throw New ArgumentException("Value must be of type clsHistoryExam.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Removal applies the same exact-type test. OnValidate has already run on the value by the
    ''' time this is reached.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, _
       ByVal value As Object)
        If value.GetType() IsNot System.Type.GetType( _
           "GarneTo.clsHistoryExam") Then
            Throw New ArgumentException("Value must be of type clsHistoryExam.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the incoming value is checked; the replaced oldValue is not examined.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, _
       ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType() IsNot System.Type.GetType( _
           "GarneTo.clsHistoryExam") Then
            Throw New ArgumentException("newValue must be of type clsHistoryExam.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before the insert, remove and set hooks. Because GetType is called
    ''' on the value, passing Nothing fails here with a NullReferenceException rather than the
    ''' ArgumentException.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType() IsNot System.Type.GetType( _
           "GarneTo.clsHistoryExam") Then
            Throw New ArgumentException("value must be of type clsHistoryExam.")
        End If
    End Sub

    ''' <summary>
    ''' Surrounding spaces are trimmed, so " Algebra " is stored as "Algebra" and LoadBy searches
    ''' LIKE "%Algebra%". An empty title gives "%%", which matches every non-null title.
    ''' </summary>
    Public WriteOnly Property ExamTitle() As String
        Set(ByVal value As String)
            Me.wpExamTitle = Trim(value)
        End Set
    End Property

    ''' <summary>
    ''' LoadBy writes this as a literal number, so 42 adds AND [idStudent] = 42.
    ''' </summary>
    Public WriteOnly Property idStudent() As UInt32
        Set(ByVal value As UInt32)
            Me.wpidStudent = value
        End Set
    End Property

    ''' <summary>
    ''' Lower end of the GenerationDate range. It is paired with GenerationDateTO, and both are sent
    ''' as OleDb date parameters.
    ''' </summary>
    Public WriteOnly Property GenerationDateFROM() As Date
        Set(ByVal value As Date)
            Me.wpGenerationDateFROM = value
        End Set
    End Property

    Public WriteOnly Property GenerationDateTO() As Date
        Set(ByVal value As Date)
            Me.wpGenerationDateTO = value
        End Set
    End Property

    ''' <summary>
    ''' ApplyDateFROM and ApplyDateTO bound the ApplyDate filter in the same way, with both ends
    ''' inclusive.
    ''' </summary>
    Public WriteOnly Property ApplyDateFROM() As Date
        Set(ByVal value As Date)
            Me.wpApplyDateFROM = value
        End Set
    End Property

    Public WriteOnly Property ApplyDateTO() As Date
        Set(ByVal value As Date)
            Me.wpApplyDateTO = value
        End Set
    End Property

    ''' <summary>
    ''' Written as a literal number in the idClass condition.
    ''' </summary>
    Public WriteOnly Property idClass() As UInt32
        Set(ByVal value As UInt32)
            Me.wpidClass = value
        End Set
    End Property

    ''' <summary>
    ''' Written into the SQL as its decimal number, so 3 becomes AND [EvaluationFormatType] = 3.
    ''' </summary>
    Public WriteOnly Property EvaluationFormatType() As Byte
        Set(ByVal value As Byte)
            Me.wpEvaluationFormatType = value
        End Set
    End Property

    ''' <summary>
    ''' LoadBy writes this as the literal TRUE or FALSE when its SeeFinalEvaluation flag is set. The
    ''' flag decides whether to filter; this value decides which rows match.
    ''' </summary>
    Public WriteOnly Property SeeFinalEvaluation() As Boolean
        Set(ByVal value As Boolean)
            Me.wpSeeFinalEvaluation = value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed like ExamTitle but matched with equality rather than LIKE, so "A1" finds only rows
    ''' whose TAG equals "A1".
    ''' </summary>
    Public WriteOnly Property TAG() As String
        Set(ByVal value As String)
            Me.wpTAG = Trim(value)
        End Set
    End Property

    ''' <summary>
    ''' Like SeeFinalEvaluation, this becomes the literal TRUE or FALSE in the Answered filter.
    ''' </summary>
    Public WriteOnly Property Answered() As Boolean
        Set(ByVal value As Boolean)
            Me.wpAnswered = value
        End Set
    End Property

    ''' <summary>
    ''' Appended as a literal number when LoadBy filters by school.
    ''' </summary>
    Public WriteOnly Property idSchool() As UInt32
        Set(ByVal value As UInt32)
            Me.wpidSchool = value
        End Set
    End Property

    ''' <summary>
    ''' Used only when LoadBy's _Result flag is True, as an exact comparison against Dummy03.
    ''' </summary>
    Public WriteOnly Property Result() As Double
        Set(ByVal value As Double)
            Me.wpResult = value
        End Set
    End Property

    ''' <summary>
    ''' Lower bound of the inclusive Dummy03 range. With this at 6 and ValueResult2 at 8, rows
    ''' holding 6 through 8 are returned.
    ''' </summary>
    Public WriteOnly Property ValueResult1() As Double
        Set(ByVal value As Double)
            Me.wpValueResult1 = value
        End Set
    End Property

    Public WriteOnly Property ValueResult2() As Double
        Set(ByVal value As Double)
            Me.wpValueResult2 = value
        End Set
    End Property

    ''' <summary>
    ''' Reads every row of tblHistoryExam into the collection without filtering. Items are appended,
    ''' so anything already in the collection is kept, and a second call adds the same rows again.
    ''' </summary>
    Public Sub Load()
        Dim SqlAccessCommand As OleDb.OleDbCommand = Nothing
        Dim myConnection As OleDb.OleDbConnection = Nothing
        Dim myReader As OleDb.OleDbDataReader = Nothing
        Dim Value As clsHistoryExam
        Try
            ' Each call opens its own connection from the shared clsGeneral.ConnectionString and
            ' closes it before returning.
            myConnection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
            myConnection.Open()
            SqlAccessCommand = New System.Data.OleDb.OleDbCommand(wpSqlAccessSelectAll, myConnection)
            myReader = SqlAccessCommand.ExecuteReader
            With myReader
                ' One new clsHistoryExam is built per row. A fresh object is needed because Add
                ' stores the reference; reusing one object would make every entry show the last
                ' row.
                Do While .Read()
                    If .HasRows Then
                        Value = New clsHistoryExam()
                        ' Each nullable column falls back to a default: 0 for numbers, an empty
                        ' string for text and False for flags. IIf returns Object, and the
                        ' assignment converts it to the property's type.
                        Value.idExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        Value.idSchool = IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool"))
                        Value.idClass = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                        Value.idStudent = IIf(IsDBNull(.Item("idStudent")), 0, .Item("idStudent"))
                        Value.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                        Value.EvaluationFormatType = IIf(IsDBNull(.Item("EvaluationFormatType")), 0, .Item("EvaluationFormatType"))
                        Value.ExamTitle = IIf(IsDBNull(.Item("ExamTitle")), "", .Item("ExamTitle"))
                        ' Null dates become 1 January 1900. The text "01-01-1900" reads the same
                        ' whether the culture puts the day or the month first.
                        If IsDBNull(.Item("GenerationDate")) Then
                            Value.GenerationDate = "01-01-1900"
                        Else
                            Value.GenerationDate = .Item("GenerationDate")
                        End If
                        ' The same date fallback applies to ApplyDate and to the two validity
                        ' times below.
                        If IsDBNull(.Item("ApplyDate")) Then
                            Value.ApplyDate = "01-01-1900"
                        Else
                            Value.ApplyDate = .Item("ApplyDate")
                        End If
                        If IsDBNull(.Item("ValidStartTime")) Then
                            Value.ValidStartTime = "01-01-1900"
                        Else
                            Value.ValidStartTime = .Item("ValidStartTime")
                        End If
                        If IsDBNull(.Item("ValidEndTime")) Then
                            Value.ValidEndTime = "01-01-1900"
                        Else
                            Value.ValidEndTime = .Item("ValidEndTime")
                        End If
                        ' Code and limit columns default to 0 when null.
                        Value.ExamGenerationType = IIf(IsDBNull(.Item("ExamGenerationType")), 0, .Item("ExamGenerationType"))
                        Value.ExamFormatType = IIf(IsDBNull(.Item("ExamFormatType")), 0, .Item("ExamFormatType"))
                        Value.TimeLimitType = IIf(IsDBNull(.Item("TimeLimitType")), 0, .Item("TimeLimitType"))
                        Value.TimeLimit = IIf(IsDBNull(.Item("TimeLimit")), 0, .Item("TimeLimit"))
                        Value.Origin = IIf(IsDBNull(.Item("Origin")), 0, .Item("Origin"))
                        If IsDBNull(.Item("StartTime")) Then
                            Value.StartTime = "01-01-1900"
                        Else
                            Value.StartTime = .Item("StartTime")
                        End If
                        If IsDBNull(.Item("EndTime")) Then
                            Value.EndTime = "01-01-1900"
                        Else
                            Value.EndTime = .Item("EndTime")
                        End If
                        ' From here on, text columns default to an empty string and the two flag
                        ' columns default to False.
                        Value.KeyWord = IIf(IsDBNull(.Item("KeyWord")), "", .Item("KeyWord"))
                        Value.SeeFinalEvaluation = IIf(IsDBNull(.Item("SeeFinalEvaluation")), False, .Item("SeeFinalEvaluation"))
                        Value.ExamWelcomeMessage = IIf(IsDBNull(.Item("ExamWelcomeMessage")), "", .Item("ExamWelcomeMessage"))
                        Value.ExamWelcomeMessage2 = IIf(IsDBNull(.Item("ExamWelcomeMessage2")), "", .Item("ExamWelcomeMessage2"))
                        Value.ExamEndingMessage = IIf(IsDBNull(.Item("ExamEndingMessage")), "", .Item("ExamEndingMessage"))
                        Value.QuizTemplate = IIf(IsDBNull(.Item("QuizTemplate")), "", .Item("QuizTemplate"))
                        Value.OntheNet = IIf(IsDBNull(.Item("OntheNet")), False, .Item("OntheNet"))
                        Value.Answered = IIf(IsDBNull(.Item("Answered")), False, .Item("Answered"))
                        Value.Subject = IIf(IsDBNull(.Item("Subject")), "", .Item("Subject"))
                        Value.Theme = IIf(IsDBNull(.Item("Theme")), "", .Item("Theme"))
                        Value.StudentName = IIf(IsDBNull(.Item("StudentName")), "", .Item("StudentName"))
                        Value.StudentControlNumber = IIf(IsDBNull(.Item("StudentControlNumber")), "", .Item("StudentControlNumber"))
                        Value.StudentEmail = IIf(IsDBNull(.Item("StudentEmail")), "", .Item("StudentEmail"))
                        Value.SchoolName = IIf(IsDBNull(.Item("SchoolName")), "", .Item("SchoolName"))
                        Value.InstructorName = IIf(IsDBNull(.Item("InstructorName")), "", .Item("InstructorName"))
                        Value.InstructionsTrueFalse = IIf(IsDBNull(.Item("InstructionsTrueFalse")), "", .Item("InstructionsTrueFalse"))
                        Value.InstructionsYesNo = IIf(IsDBNull(.Item("InstructionsYesNo")), "", .Item("InstructionsYesNo"))
                        Value.InstructionsMCh1 = IIf(IsDBNull(.Item("InstructionsMCh1")), "", .Item("InstructionsMCh1"))
                        Value.InstructionsMChN = IIf(IsDBNull(.Item("InstructionsMChN")), "", .Item("InstructionsMChN"))
                        Value.InstructionsOpen = IIf(IsDBNull(.Item("InstructionsOpen")), "", .Item("InstructionsOpen"))
                        Value.InstructionsEssay = IIf(IsDBNull(.Item("InstructionsEssay")), "", .Item("InstructionsEssay"))
                        Value.InstructionsComplete = IIf(IsDBNull(.Item("InstructionsComplete")), "", .Item("InstructionsComplete"))
                        Value.InstructionsMatching = IIf(IsDBNull(.Item("InstructionsMatching")), "", .Item("InstructionsMatching"))
                        Value.InstructionsSequence = IIf(IsDBNull(.Item("InstructionsSequence")), "", .Item("InstructionsSequence"))
                        Value.InstructionsUnderstanding = IIf(IsDBNull(.Item("InstructionsUnderstanding")), "", .Item("InstructionsUnderstanding"))
                        Value.InstructionsOpenFormula = IIf(IsDBNull(.Item("InstructionsOpenFormula")), "", .Item("InstructionsOpenFormula"))
                        Value.InstructionsMChFormula = IIf(IsDBNull(.Item("InstructionsMChFormula")), "", .Item("InstructionsMChFormula"))
                        ' The Dummy03 column supplies Result, with 0.0 when it is null.
                        Value.Result = IIf(IsDBNull(.Item("Dummy03")), 0.0, .Item("Dummy03"))
                        ' Add runs the type hooks. An item added before a later row fails stays in
                        ' the collection, because the catch does not remove it.
                        Me.Add(Value)
                        Value = Nothing
                    End If
                Loop
            End With
            ' The reader is closed before the connection, since an open reader keeps the
            ' connection busy.
            myReader.Close()
            myReader = Nothing
            SqlAccessCommand.Dispose()
            SqlAccessCommand = Nothing
            myConnection.Close()
            myConnection.Dispose()
            myConnection = Nothing
        Catch ex As Exception
            myReader = Nothing
            SqlAccessCommand = Nothing
            If myConnection IsNot Nothing AndAlso myConnection.State = ConnectionState.Open Then
                myConnection.Close()
                myConnection.Dispose()
            End If
            myConnection = Nothing
            Throw New Exception(Me.GetType().ToString + ".Load: " + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each True flag adds one AND condition built from the matching stored filter value. Flags
    ''' left False add nothing, so calling with no flags loads every row like Load. Results are
    ''' appended to the current contents.
    ''' </summary>
    Public Sub LoadBy(Optional ByRef ExamTitle As Boolean = False _
                    , Optional ByRef idStudent As Boolean = False _
                    , Optional ByRef GenerationDate As Boolean = False _
                    , Optional ByRef ApplyDate As Boolean = False _
                    , Optional ByRef idClass As Boolean = False _
                    , Optional ByRef EvaluationFormatType As Boolean = False _
                    , Optional ByRef SeeFinalEvaluation As Boolean = False _
                    , Optional ByRef TAG As Boolean = False _
                    , Optional ByRef Answered As Boolean = False _
                    , Optional ByRef idSchool As Boolean = False _
                    , Optional ByVal _Result As Boolean = False _
                    , Optional ByVal _BetweenResults As Boolean = False)

        Dim SqlAccessCommand As OleDb.OleDbCommand = Nothing
        Dim myConnection As OleDb.OleDbConnection = Nothing
        Dim myReader As OleDb.OleDbDataReader = Nothing
        Dim Value As clsHistoryExam
        ' Starting with 1 = 1 lets every condition be added as " AND ..." without tracking which
        ' one comes first.
        Dim Sql = " WHERE  1 = 1 "
        ' OleDb binds ? placeholders by position, not by name. Parameters must therefore be added
        ' here in the same order their ? marks are appended to Sql. For example, with ExamTitle
        ' and GenerationDate both True, the clause is WHERE 1 = 1 AND [ExamTitle] LIKE ? AND
        ' [GenerationDate] BETWEEN ? AND ?, with values "%title%", FROM and TO in that order.
        Dim SqlParameters As New List(Of OleDb.OleDbParameter)

        Try
            myConnection = New System.Data.OleDb.OleDbConnection(clsGeneral.ConnectionString)
            myConnection.Open()

            ' Contains-match: the stored title is wrapped in % on both sides.
            If ExamTitle Then
                Sql += " AND [ExamTitle] LIKE ?"
                SqlParameters.Add(New OleDb.OleDbParameter("ExamTitle", "%" + Me.wpExamTitle + "%"))
            End If

            ' Numeric ids are written straight into the text rather than bound. They add no entry
            ' to SqlParameters and do not shift the positions of later ? marks.
            If idStudent Then
                Sql += " AND [idStudent] = " + CType(Me.wpidStudent, String)
            End If

            ' Inclusive on both ends. The two dates are typed as OleDbType.Date and added FROM
            ' before TO to follow the ? order.
            If GenerationDate Then
                Sql += " AND [GenerationDate] BETWEEN ? AND ?"
                SqlParameters.Add(New OleDb.OleDbParameter("GenerationDateFROM", OleDb.OleDbType.Date) With {.Value = Me.wpGenerationDateFROM})
                SqlParameters.Add(New OleDb.OleDbParameter("GenerationDateTO", OleDb.OleDbType.Date) With {.Value = Me.wpGenerationDateTO})
            End If

            If ApplyDate Then
                Sql += " AND [ApplyDate] BETWEEN ? AND ?"
                SqlParameters.Add(New OleDb.OleDbParameter("ApplyDateFROM", OleDb.OleDbType.Date) With {.Value = Me.wpApplyDateFROM})
                SqlParameters.Add(New OleDb.OleDbParameter("ApplyDateTO", OleDb.OleDbType.Date) With {.Value = Me.wpApplyDateTO})
            End If

            If idClass Then
                Sql += " AND [idClass] = " + CType(Me.wpidClass, String)
            End If

            If EvaluationFormatType Then
                Sql += " AND [EvaluationFormatType] = " + CType(Me.wpEvaluationFormatType, String)
            End If

            If SeeFinalEvaluation Then
                ' Boolean filters are written as the literals TRUE or FALSE; IIf picks the text
                ' from the stored value.
                Sql = Sql & " AND [SeeFinalEvaluation] = " & IIf(Me.wpSeeFinalEvaluation, "TRUE", "FALSE")
            End If

            If TAG Then
                ' This is the last bound parameter. It follows any ExamTitle and date parameters,
                ' matching where its ? falls in the clause.
                Sql += " AND [TAG] = ?"
                SqlParameters.Add(New OleDb.OleDbParameter("TAG", Me.wpTAG))
            End If

            If Answered Then
                Sql = Sql & " AND [Answered] = " & IIf(Me.wpAnswered, "TRUE", "FALSE")
            End If

            If idSchool Then
                Sql += " AND [idSchool] = " + CType(Me.wpidSchool, String)
            End If

            If _Result Then
                ' InvariantCulture keeps a dot as the decimal separator, so 7.5 is written as 7.5
                ' and not as 7,5, which the SQL would read differently.
                Sql += " AND [Dummy03] = " + Me.wpResult.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            ' _Result and _BetweenResults may both be set. Their conditions are joined with AND,
            ' so a row must equal Result and also lie between the two bounds.
            If _BetweenResults Then
                Sql += " AND [Dummy03] BETWEEN " + Me.wpValueResult1.ToString(System.Globalization.CultureInfo.InvariantCulture) + " AND " + Me.wpValueResult2.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            ' The WHERE text is appended to the shared SELECT, and the parameter list is attached
            ' in its built order before executing.
            SqlAccessCommand = New System.Data.OleDb.OleDbCommand(Me.wpSqlAccessSelectAll + Sql, myConnection)
            SqlAccessCommand.Parameters.AddRange(SqlParameters.ToArray())
            myReader = SqlAccessCommand.ExecuteReader

            ' Row mapping matches Load's, with the same null defaults and the same
            ' Dummy03-to-Result copy. A column change must be made in both loaders and in the
            ' SELECT text.
            With myReader
                Do While .Read()
                    If .HasRows Then
                        Value = New clsHistoryExam()
                        Value.idExam = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                        Value.idSchool = IIf(IsDBNull(.Item("idSchool")), 0, .Item("idSchool"))
                        Value.idClass = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                        Value.idStudent = IIf(IsDBNull(.Item("idStudent")), 0, .Item("idStudent"))
                        Value.TAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                        Value.EvaluationFormatType = IIf(IsDBNull(.Item("EvaluationFormatType")), 0, .Item("EvaluationFormatType"))
                        Value.ExamTitle = IIf(IsDBNull(.Item("ExamTitle")), "", .Item("ExamTitle"))
                        If IsDBNull(.Item("GenerationDate")) Then
                            Value.GenerationDate = "01-01-1900"
                        Else
                            Value.GenerationDate = .Item("GenerationDate")
                        End If
                        If IsDBNull(.Item("ApplyDate")) Then
                            Value.ApplyDate = "01-01-1900"
                        Else
                            Value.ApplyDate = .Item("ApplyDate")
                        End If
                        If IsDBNull(.Item("ValidStartTime")) Then
                            Value.ValidStartTime = "01-01-1900"
                        Else
                            Value.ValidStartTime = .Item("ValidStartTime")
                        End If
                        If IsDBNull(.Item("ValidEndTime")) Then
                            Value.ValidEndTime = "01-01-1900"
                        Else
                            Value.ValidEndTime = .Item("ValidEndTime")
                        End If
                        Value.ExamGenerationType = IIf(IsDBNull(.Item("ExamGenerationType")), 0, .Item("ExamGenerationType"))
                        Value.ExamFormatType = IIf(IsDBNull(.Item("ExamFormatType")), 0, .Item("ExamFormatType"))
                        Value.TimeLimitType = IIf(IsDBNull(.Item("TimeLimitType")), 0, .Item("TimeLimitType"))
                        Value.TimeLimit = IIf(IsDBNull(.Item("TimeLimit")), 0, .Item("TimeLimit"))
                        Value.Origin = IIf(IsDBNull(.Item("Origin")), 0, .Item("Origin"))
                        If IsDBNull(.Item("StartTime")) Then
                            Value.StartTime = "01-01-1900"
                        Else
                            Value.StartTime = .Item("StartTime")
                        End If
                        If IsDBNull(.Item("EndTime")) Then
                            Value.EndTime = "01-01-1900"
                        Else
                            Value.EndTime = .Item("EndTime")
                        End If
                        Value.KeyWord = IIf(IsDBNull(.Item("KeyWord")), "", .Item("KeyWord"))
                        Value.SeeFinalEvaluation = IIf(IsDBNull(.Item("SeeFinalEvaluation")), False, .Item("SeeFinalEvaluation"))
                        Value.ExamWelcomeMessage = IIf(IsDBNull(.Item("ExamWelcomeMessage")), "", .Item("ExamWelcomeMessage"))
                        Value.ExamWelcomeMessage2 = IIf(IsDBNull(.Item("ExamWelcomeMessage2")), "", .Item("ExamWelcomeMessage2"))
                        Value.ExamEndingMessage = IIf(IsDBNull(.Item("ExamEndingMessage")), "", .Item("ExamEndingMessage"))
                        Value.QuizTemplate = IIf(IsDBNull(.Item("QuizTemplate")), "", .Item("QuizTemplate"))
                        Value.OntheNet = IIf(IsDBNull(.Item("OntheNet")), False, .Item("OntheNet"))
                        Value.Answered = IIf(IsDBNull(.Item("Answered")), False, .Item("Answered"))
                        Value.Subject = IIf(IsDBNull(.Item("Subject")), "", .Item("Subject"))
                        Value.Theme = IIf(IsDBNull(.Item("Theme")), "", .Item("Theme"))
                        Value.StudentName = IIf(IsDBNull(.Item("StudentName")), "", .Item("StudentName"))
                        Value.StudentControlNumber = IIf(IsDBNull(.Item("StudentControlNumber")), "", .Item("StudentControlNumber"))
                        Value.StudentEmail = IIf(IsDBNull(.Item("StudentEmail")), "", .Item("StudentEmail"))
                        Value.SchoolName = IIf(IsDBNull(.Item("SchoolName")), "", .Item("SchoolName"))
                        Value.InstructorName = IIf(IsDBNull(.Item("InstructorName")), "", .Item("InstructorName"))
                        Value.InstructionsTrueFalse = IIf(IsDBNull(.Item("InstructionsTrueFalse")), "", .Item("InstructionsTrueFalse"))
                        Value.InstructionsYesNo = IIf(IsDBNull(.Item("InstructionsYesNo")), "", .Item("InstructionsYesNo"))
                        Value.InstructionsMCh1 = IIf(IsDBNull(.Item("InstructionsMCh1")), "", .Item("InstructionsMCh1"))
                        Value.InstructionsMChN = IIf(IsDBNull(.Item("InstructionsMChN")), "", .Item("InstructionsMChN"))
                        Value.InstructionsOpen = IIf(IsDBNull(.Item("InstructionsOpen")), "", .Item("InstructionsOpen"))
                        Value.InstructionsEssay = IIf(IsDBNull(.Item("InstructionsEssay")), "", .Item("InstructionsEssay"))
                        Value.InstructionsComplete = IIf(IsDBNull(.Item("InstructionsComplete")), "", .Item("InstructionsComplete"))
                        Value.InstructionsMatching = IIf(IsDBNull(.Item("InstructionsMatching")), "", .Item("InstructionsMatching"))
                        Value.InstructionsSequence = IIf(IsDBNull(.Item("InstructionsSequence")), "", .Item("InstructionsSequence"))
                        Value.InstructionsUnderstanding = IIf(IsDBNull(.Item("InstructionsUnderstanding")), "", .Item("InstructionsUnderstanding"))
                        Value.InstructionsOpenFormula = IIf(IsDBNull(.Item("InstructionsOpenFormula")), "", .Item("InstructionsOpenFormula"))
                        Value.InstructionsMChFormula = IIf(IsDBNull(.Item("InstructionsMChFormula")), "", .Item("InstructionsMChFormula"))
                        Value.Result = IIf(IsDBNull(.Item("Dummy03")), 0.0, .Item("Dummy03"))
                        Me.Add(Value)
                        Value = Nothing
                    End If
                Loop
            End With
            ' Reader first, then command, then connection, the same order as in Load.
            myReader.Close()
            myReader = Nothing
            SqlAccessCommand.Dispose()
            SqlAccessCommand = Nothing
            myConnection.Close()
            myConnection.Dispose()
            myConnection = Nothing
        Catch ex As Exception
            myReader = Nothing
            SqlAccessCommand = Nothing
            If myConnection IsNot Nothing AndAlso myConnection.State = ConnectionState.Open Then
                myConnection.Close()
                myConnection.Dispose()
            End If
            myConnection = Nothing
            Throw New Exception(Me.GetType().ToString + ".LoadBy: " + ex.Message, ex)
        End Try
    End Sub

End Class
