' Holds a typed list of clsExam objects and fills it from the tblExam table through OLE DB. Load
' appends every row of the table. LoadBy appends only the rows that pass the filters chosen by its
' Boolean flags. It reads each filter value from a private field set earlier through the matching
' write-only property, so those properties must be set before LoadBy is called. Both loaders map
' each row to a new clsExam in the same way, turning database nulls into zero, empty text, False
' or the date 1900-01-01, and append it through Add, so the type checks in the overrides run for
' every loaded row. Neither loader empties the list first, so repeated calls accumulate items.
Imports System.Data.OleDb

''' <summary>
''' Items are stored in the protected List inherited from CollectionBase; the public members only
''' cast to and from clsExam, and the overrides below reject objects of any other type.
''' </summary>
Public Class clsExamsCol
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Filter values read by LoadBy; each one is used only when the matching flag is passed, for
    ''' example wpExamTitle only with _ExamTitle.
    ''' </summary>
    Private wpExamTitle As String
    Private wpStudent As UInt32
    Private wpGenerationDateFROM As DateTime
    Private wpGenerationDateTO As DateTime
    Private wpApplyDateFROM As DateTime
    Private wpApplyDateTO As DateTime
    Private wpClass As UInt32
    Private wpEvaluationFormatType As Byte
    Private wpOnTheNet As Boolean
    Private wpAnswered As Boolean
    Private wpOutOfUse As Boolean
    Private wpReturnQuestion As Boolean
    ''' <summary>
    ''' wpResult is compared with the Dummy03 column for an exact match, and wpValueResult1 and
    ''' wpValueResult2 are the first and second bounds of the _BetweenResults range.
    ''' </summary>
    Private wpResult As Double
    Private wpValueResult1 As Double
    Private wpValueResult2 As Double

    ''' <summary>
    ''' Columns are read back by name in the loaders, so removing one here makes dr.Item throw
    ''' inside the read loop and the whole load fails through the Catch block.
    ''' </summary>
    Private wpSelectQry As String = " SELECT    [IdExam] " & _
                                    " ,         [EvaluationFormatType] " & _
                                    " ,         [ExamTitle] " & _
                                    " ,         [GenerationDate] " & _
                                    " ,         [ApplyDate] " & _
                                    " ,         [ValidStartTime] " & _
                                    " ,         [ValidEndTime] " & _
                                    " ,         [ExamGenerationType] " & _
                                    " ,         [ExamFormatType] " & _
                                    " ,         [TimeLimitType] " & _
                                    " ,         [TimeLimit] " & _
                                    " ,         [Origin] " & _
                                    " ,         [StartTime]  " & _
                                    " ,         [EndTime] " & _
                                    " ,         [KeyWord]  " & _
                                    " ,         [SeeFinalEvaluation] " & _
                                    " ,         [ExamWelcomeMessage] " & _
                                    " ,         [ExamEndingMessage]  " & _
                                    " ,         [QuizTemplate] " & _
                                    " ,         [idClass] " & _
                                    " ,         [idStudent] " & _
                                    " ,         [TAG] " & _
                                    " ,         [ExamWelcomeMessage2] " & _
                                    " ,         [OnTheNet] " & _
                                    " ,         [Answered] " & _
                                    " ,         [OutOfUse] " & _
                                    " ,         [ReturnQuestion] " & _
                                    " ,         [Dummy03] " & _
                                    " FROM      tblExam "
    ''' <summary>
    ''' Same column list as wpSelectQry plus a {0} placeholder that String.Format fills with the
    ''' WHERE clause LoadBy builds; any literal brace added to this text would have to be doubled
    ''' for String.Format.
    ''' </summary>
    Private wpSelectQryBy As String = " SELECT        [IdExam] " & _
                                        " ,             [EvaluationFormatType] " & _
                                        " ,             [ExamTitle] " & _
                                        " ,             [GenerationDate] " & _
                                        " ,             [ApplyDate] " & _
                                        " ,             [ValidStartTime] " & _
                                        " ,             [ValidEndTime] " & _
                                        " ,             [ExamGenerationType] " & _
                                        " ,             [ExamFormatType] " & _
                                        " ,             [TimeLimitType] " & _
                                        " ,             [TimeLimit] " & _
                                        " ,             [Origin] " & _
                                        " ,             [StartTime]  " & _
                                        " ,             [EndTime] " & _
                                        " ,             [KeyWord]  " & _
                                        " ,             [SeeFinalEvaluation] " & _
                                        " ,             [ExamWelcomeMessage] " & _
                                        " ,             [ExamEndingMessage]  " & _
                                        " ,             [QuizTemplate] " & _
                                        " ,             [idClass] " & _
                                        " ,             [idStudent] " & _
                                        " ,             [TAG] " & _
                                        " ,             [ExamWelcomeMessage2] " & _
                                        " ,             [OnTheNet] " & _
                                        " ,             [Answered] " & _
                                        " ,             [OutOfUse] " & _
                                        " ,             [ReturnQuestion] " & _
                                        " ,             [Dummy03] " & _
                                        " FROM          tblExam " & _
                                        " WHERE         {0} "
    ''' <summary>
    ''' Reading casts the stored object back to clsExam; assigning goes through OnValidate and
    ''' OnSet, so only an exact clsExam can be stored.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsExam
        Get
            Return DirectCast(List(index), clsExam)
        End Get
        Set(ByVal value As clsExam)
            List(index) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the zero-based position of the new item; Load and LoadBy call this once per row.
    ''' </summary>
    Public Function Add(ByVal value As clsExam) As Integer
        Return (List.Add(value))
    End Function
    Public Function indexof(ByVal value As clsExam) As Integer
        Return (List.IndexOf(value))
    End Function
    ''' <summary>
    ''' CollectionBase throws ArgumentException when the value is not in the list.
    ''' </summary>
    Public Sub Remove(ByVal value As clsExam)
        List.Remove(value)
    End Sub
    Public Function Contains(ByVal Value As clsExam) As Boolean
        Return (List.Contains(Value))
    End Function
    ''' <summary>
    ''' The exact runtime type is compared with GarneTo.clsExam resolved by name, so an object of a
    ''' class derived from clsExam is rejected too; if the name does not resolve, GetType returns
    ''' Nothing and every check throws.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot System.Type.GetType("GarneTo.clsExam") Then
            Throw New ArgumentException("Value must be of type clsExam.", "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot System.Type.GetType("GarneTo.clsExam") Then
            Throw New ArgumentException("Value must be of type clsExam.", "value")
        End If
    End Sub
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot System.Type.GetType("GarneTo.clsExam") Then
            Throw New ArgumentException("newValue must be of type clsExam.", "newValue")
        End If
    End Sub
    ''' <summary>
    ''' CollectionBase calls OnValidate before OnInsert, OnRemove and OnSet, so the checks in those
    ''' three repeat this one.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType IsNot System.Type.GetType("GarneTo.clsExam") Then
            Throw New ArgumentException("value must be of type clsExam.")
        End If
    End Sub
    Public WriteOnly Property ReturnQuestion() As Boolean
        Set(ByVal value As Boolean)
            wpReturnQuestion = value
        End Set
    End Property

    ''' <summary>
    ''' The filter properties are write-only, so a caller cannot read back what it set; the student
    ''' number is compared with [idStudent] when _Student is passed.
    ''' </summary>
    Public WriteOnly Property Student() As UInt32
        Set(ByVal value As UInt32)
            wpStudent = value
        End Set
    End Property

    ''' <summary>
    ''' Searched as a substring of [ExamTitle] when _ExamTitle is passed.
    ''' </summary>
    Public WriteOnly Property ExamTitle() As String
        Set(ByVal value As String)
            wpExamTitle = value
        End Set
    End Property

    ''' <summary>
    ''' GenerationDateFROM and GenerationDateTO are the inclusive bounds for _GenerationDate; left
    ''' at the constructor value of 1900-01-01, the range covers only that single instant.
    ''' </summary>
    Public WriteOnly Property GenerationDateFROM() As Date
        Set(ByVal value As Date)
            wpGenerationDateFROM = value
        End Set
    End Property

    Public WriteOnly Property GenerationDateTO() As Date
        Set(ByVal value As Date)
            wpGenerationDateTO = value
        End Set
    End Property

    ''' <summary>
    ''' ApplyDateFROM and ApplyDateTO are the inclusive bounds for _ApplicationDate, passed in that
    ''' order as the two parameters.
    ''' </summary>
    Public WriteOnly Property ApplyDateFROM() As Date
        Set(ByVal value As Date)
            wpApplyDateFROM = value
        End Set
    End Property

    ''' <summary>
    ''' This is the only filter property that also has a getter.
    ''' </summary>
    Public Property ApplyDateTO() As Date
        Get
            Return wpApplyDateTO
        End Get
        Set(ByVal value As Date)
            wpApplyDateTO = value
        End Set
    End Property

    ''' <summary>
    ''' Compared with [IdClass] when _Class is passed; the number is written directly into the SQL
    ''' text.
    ''' </summary>
    Public WriteOnly Property Class1() As UInt32
        Set(ByVal value As UInt32)
            wpClass = value
        End Set
    End Property

    ''' <summary>
    ''' Used by the _ExamFormatType flag, which compares it with the EvaluationFormatType column,
    ''' not with the ExamFormatType column.
    ''' </summary>
    Public WriteOnly Property EvaluationFormatType() As Byte
        Set(ByVal value As Byte)
            wpEvaluationFormatType = value
        End Set
    End Property

    ''' <summary>
    ''' The OnTheNet, Answered and OutOfUse values are written into the SQL as the keyword TRUE or
    ''' FALSE when their flag is passed.
    ''' </summary>
    Public WriteOnly Property OnTheNet() As Boolean
        Set(ByVal value As Boolean)
            wpOnTheNet = value
        End Set
    End Property

    Public WriteOnly Property Answered() As Boolean
        Set(ByVal value As Boolean)
            wpAnswered = value
        End Set
    End Property

    Public WriteOnly Property OutOfUse() As Boolean
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

    ''' <summary>
    ''' Compared with Dummy03, the column the loaders copy into clsExam.Result.
    ''' </summary>
    Public WriteOnly Property Result() As Double
        Set(ByVal value As Double)
            wpResult = value
        End Set
    End Property

    ''' <summary>
    ''' ValueResult1 fills the first BETWEEN parameter and ValueResult2 the second.
    ''' </summary>
    Public WriteOnly Property ValueResult1() As Double
        Set(ByVal value As Double)
            wpValueResult1 = value
        End Set
    End Property

    Public WriteOnly Property ValueResult2() As Double
        Set(ByVal value As Double)
            wpValueResult2 = value
        End Set
    End Property


    ''' <summary>
    ''' Each string 1900-01-01 is converted to Date by Visual Basic's implicit conversion. It is the
    ''' same date the loaders store for null date columns, so in memory an unset bound and a null
    ''' column look alike. wpValueResult1 and wpValueResult2 are not set here and keep the Double
    ''' default of zero.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        wpExamTitle = ""
        wpStudent = 0
        wpGenerationDateFROM = "1900-01-01"
        wpApplyDateFROM = "1900-01-01"
        wpGenerationDateTO = "1900-01-01"
        wpApplyDateTO = "1900-01-01"
        wpClass = 0
        wpEvaluationFormatType = 0
        wpOnTheNet = False
        wpAnswered = False
        wpOutOfUse = False
        wpReturnQuestion = False
        wpResult = 0


    End Sub

    ''' <summary>
    ''' Loads every row of tblExam without any filter and appends one clsExam per row.
    ''' </summary>
    Public Sub Load()
        Dim cn As OleDbConnection
        Dim dr As OleDbDataReader
        Dim cmd As OleDbCommand
        Dim strSelect As String
        Dim CurrentExam As clsExam
        Dim MyError As Exception

        strSelect = wpSelectQry

        ' The connection string comes from clsGeneral. The connection is opened only inside Try,
        ' so a failure to open is also reported with the clsExamsCol.Load prefix.
        cn = New OleDbConnection(clsGeneral.ConnectionString)
        cmd = New OleDbCommand(strSelect, cn)

        cmd.CommandType = CommandType.Text

        Try
            cn.Open()
            dr = cmd.ExecuteReader
            ' Each row becomes a new clsExam appended to the end; items already in the list stay.
            While dr.Read
                CurrentExam = New clsExam
                ' IIf evaluates both branches before choosing, which is harmless here because
                ' dr.Item returns DBNull.Value instead of throwing; the chosen Object is then
                ' converted to the property's type on assignment, and a value that cannot convert
                ' ends the load through the Catch block.
                CurrentExam.Id = IIf(IsDBNull(dr.Item("idExam")), 0, dr.Item("idExam"))
                CurrentExam.EvaluationFormatType = IIf(IsDBNull(dr.Item("EvaluationFormatType")), 0, dr.Item("EvaluationFormatType"))
                CurrentExam.ExamTitle = IIf(IsDBNull(dr.Item("ExamTitle")), "", dr.Item("ExamTitle"))
                ' Null dates become 1900-01-01 rather than Nothing, so code reading these exams
                ' must treat that date as meaning no value.
                If (IsDBNull(dr.Item("GenerationDate"))) Then
                    CurrentExam.GenerationDate = "1900-01-01"
                Else
                    CurrentExam.GenerationDate = dr.Item("GenerationDate")
                End If
                If (IsDBNull(dr.Item("ApplyDate"))) Then
                    CurrentExam.ApplyDate = "1900-01-01"
                Else
                    CurrentExam.ApplyDate = dr.Item("ApplyDate")
                End If
                If (IsDBNull(dr.Item("ValidStartTime"))) Then
                    CurrentExam.ValidStartTime = "1900-01-01"
                Else
                    CurrentExam.ValidStartTime = dr.Item("ValidStartTime")
                End If
                If (IsDBNull(dr.Item("ValidEndTime"))) Then
                    CurrentExam.ValidEndTime = "1900-01-01"
                Else
                    CurrentExam.ValidEndTime = dr.Item("ValidEndTime")
                End If

                CurrentExam.ExamGenerationType = IIf(IsDBNull(dr.Item("ExamGenerationType")), 0, dr.Item("ExamGenerationType"))
                ' The Id is always set, but the format object's own Load runs only for a non-null
                ' column, and it runs while this reader still holds the connection open.
                CurrentExam.ExamFormatType.Id = IIf(IsDBNull(dr.Item("ExamFormatType")), 0, dr.Item("ExamFormatType"))
                If (IsDBNull(dr.Item("ExamFormatType"))) Then
                    'Do Nothing
                Else
                    CurrentExam.ExamFormatType.Load()
                End If
                CurrentExam.TimeLimitType = IIf(IsDBNull(dr.Item("TimeLimitType")), 0, dr.Item("TimeLimitType"))
                CurrentExam.TimeLimit = IIf(IsDBNull(dr.Item("TimeLimit")), 0, dr.Item("TimeLimit"))
                CurrentExam.Origin = IIf(IsDBNull(dr.Item("Origin")), 0, dr.Item("Origin"))
                If (IsDBNull(dr.Item("StartTime"))) Then
                    CurrentExam.StartTime = "1900-01-01"
                Else
                    CurrentExam.StartTime = dr.Item("StartTime")
                End If
                If (IsDBNull(dr.Item("EndTime"))) Then
                    CurrentExam.EndTime = "1900-01-01"
                Else
                    CurrentExam.EndTime = dr.Item("EndTime")
                End If
                CurrentExam.KeyWord = IIf(IsDBNull(dr.Item("KeyWord")), "", dr.Item("KeyWord"))
                CurrentExam.SeeFinalEvaluation = IIf(IsDBNull(dr.Item("SeeFinalEvaluation")), False, dr.Item("SeeFinalEvaluation"))
                CurrentExam.ExamWelcomeMessage = IIf(IsDBNull(dr.Item("ExamWelcomeMessage")), "", dr.Item("ExamWelcomeMessage"))
                CurrentExam.ExamEndingMessage = IIf(IsDBNull(dr.Item("ExamEndingMessage")), "", dr.Item("ExamEndingMessage"))
                CurrentExam.QuizTemplate = IIf(IsDBNull(dr.Item("QuizTemplate")), "", dr.Item("QuizTemplate"))
                ' Only the ids of the class and the student are copied; the related objects
                ' themselves are not loaded here.
                CurrentExam.Class1.Id = IIf(IsDBNull(dr.Item("idClass")), 0, dr.Item("idClass"))
                CurrentExam.Student.Id = IIf(IsDBNull(dr.Item("idStudent")), 0, dr.Item("idStudent"))
                CurrentExam.TAG = IIf(IsDBNull(dr.Item("TAG")), "", dr.Item("TAG"))
                ' The column is spelled OntheNet here and OnTheNet in the query; the reader's
                ' lookup by name falls back to a case-insensitive match, so both refer to the same
                ' column.
                CurrentExam.OnTheNet = IIf(IsDBNull(dr.Item("OntheNet")), False, dr.Item("OntheNet"))
                CurrentExam.Answered = IIf(IsDBNull(dr.Item("Answered")), False, dr.Item("Answered"))
                CurrentExam.OutOfUse = IIf(IsDBNull(dr.Item("OutOfUse")), False, dr.Item("OutOfUse"))
                CurrentExam.ExamWelcomeMessage2 = IIf(IsDBNull(dr.Item("ExamWelcomeMessage2")), "", dr.Item("ExamWelcomeMessage2"))
                CurrentExam.ReturnQuestion = IIf(IsDBNull(dr.Item("ReturnQuestion")), False, dr.Item("ReturnQuestion"))
                ' Dummy03 is the column that holds the exam result; a null result becomes 0.0.
                CurrentExam.Result = IIf(IsDBNull(dr.Item("Dummy03")), 0.0, dr.Item("Dummy03"))
                Add(CurrentExam)
                CurrentExam = Nothing
            End While
            dr = Nothing
            cmd.Dispose()

            ' Closed without checking State, because reaching this line means Open succeeded.
            cn.Close()
            cn.Dispose()
            cn = Nothing

        Catch ex As Exception
            ' cmd always exists here because it was created before Try. The connection is closed
            ' only if Open succeeded, and the error is rethrown with the method name in front and
            ' the original exception as InnerException.
            MyError = ex
            cmd.Dispose()

            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            cn = Nothing
            Throw New Exception("clsExamsCol.Load: " & MyError.Message.ToString, MyError)
        End Try
    End Sub

    ''' <summary>
    ''' Each True flag ANDs one condition onto the WHERE clause, and with no flags every row is
    ''' loaded, as in Load. Example: after ExamTitle = "math" and Student = 7, calling
    ''' LoadBy(_ExamTitle:=True, _Student:=True) runs WHERE 1 = 1 AND [ExamTitle] LIKE ? AND
    ''' [idStudent] = 7 with the single parameter %math%.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _ExamTitle As Boolean = False, Optional ByVal _GenerationDate As Boolean = False, Optional ByVal _ApplicationDate As Boolean = False, Optional ByVal _Class As Boolean = False, Optional ByVal _ExamFormatType As Boolean = False, Optional ByVal _Student As Boolean = False, Optional ByVal _OnTheNet As Boolean = False, Optional ByVal _OutOfUse As Boolean = False, Optional ByVal _Answered As Boolean = False, Optional ByVal _Result As Boolean = False, Optional ByVal _BetweenResults As Boolean = False)
        Dim cn As OleDbConnection
        Dim dr As OleDbDataReader
        Dim cmd As OleDbCommand
        Dim strSelect As String
        Dim strWhere As String
        Dim CurrentExam As clsExam
        ' OLE DB binds parameters by position, not by name, so this list must be filled in the
        ' same order as the ? marks are appended to strWhere; the @ names are only labels.
        Dim whereParams As New List(Of OleDbParameter)

        ' An always-true starting condition lets every filter add its own condition with a leading
        ' AND.
        strWhere = " 1 = 1 "

        cn = New OleDbConnection(clsGeneral.ConnectionString)

        If _ExamTitle Then
            strWhere = strWhere & " AND [ExamTitle] LIKE ?"
            ' With % on both sides, LIKE matches titles that contain the text anywhere; an empty
            ' title turns into %%, which matches every non-null title.
            whereParams.Add(New OleDbParameter("@ExamTitle", OleDbType.VarWChar) With {.Value = "%" & wpExamTitle & "%"})
        End If

        If _GenerationDate Then
            ' BETWEEN includes both ends; the FROM value is added before the TO value to match the
            ' order of the ? marks.
            strWhere = strWhere & " AND [GenerationDate] BETWEEN ? AND ?"
            whereParams.Add(New OleDbParameter("@GenerationDateFROM", OleDbType.Date) With {.Value = wpGenerationDateFROM})
            whereParams.Add(New OleDbParameter("@GenerationDateTO", OleDbType.Date) With {.Value = wpGenerationDateTO})
        End If

        If _ApplicationDate Then
            strWhere = strWhere & " AND [ApplyDate] BETWEEN ? AND ?"
            whereParams.Add(New OleDbParameter("@ApplyDateFROM", OleDbType.Date) With {.Value = wpApplyDateFROM})
            whereParams.Add(New OleDbParameter("@ApplyDateTO", OleDbType.Date) With {.Value = wpApplyDateTO})
        End If

        If _Class Then
            ' Unlike the text, date and result filters, the class, format and student numbers are
            ' concatenated into the SQL as plain digits rather than passed as parameters.
            strWhere = strWhere & " AND [IdClass] = " & wpClass
        End If

        If _ExamFormatType Then
            ' The flag is named for the exam format, but the condition is on
            ' [EvaluationFormatType] and uses wpEvaluationFormatType.
            strWhere = strWhere & " AND [EvaluationFormatType] = " & wpEvaluationFormatType
        End If

        If _Student Then
            strWhere = strWhere & " AND [idStudent] = " & wpStudent
        End If
        If _OnTheNet Then
            ' IIf picks the keyword, so the SQL reads [OnTheNet] = TRUE or [OnTheNet] = FALSE; the
            ' same pattern is used for OutOfUse and Answered.
            strWhere = strWhere & " AND [OnTheNet] = " & IIf(wpOnTheNet = True, "TRUE", "FALSE")
        End If
        If _OutOfUse Then
            strWhere = strWhere & " AND [OutOfUse] = " & IIf(wpOutOfUse = True, "TRUE", "FALSE")
        End If
        If _Answered Then
            strWhere = strWhere & " AND [Answered] = " & IIf(wpAnswered = True, "TRUE", "FALSE")
        End If
        If _Result Then
            ' _Result and _BetweenResults can be passed together; a row then has to equal wpResult
            ' exactly and also fall inside the range.
            strWhere = strWhere & " AND [Dummy03] = ?"
            whereParams.Add(New OleDbParameter("@Result", OleDbType.Double) With {.Value = wpResult})
        End If

        If _BetweenResults Then
            strWhere = strWhere & " AND [Dummy03] BETWEEN ? AND ?"
            whereParams.Add(New OleDbParameter("@ValueResult1", OleDbType.Double) With {.Value = wpValueResult1})
            whereParams.Add(New OleDbParameter("@ValueResult2", OleDbType.Double) With {.Value = wpValueResult2})
        End If


        strSelect = wpSelectQryBy
        ' String.Format places the assembled clause into the {0} of wpSelectQryBy.
        strSelect = String.Format(strSelect, strWhere)

        cmd = New OleDbCommand(strSelect, cn)

        cmd.CommandType = CommandType.Text
        ' AddRange keeps the order of the list, which is the order in which the ? marks appear in
        ' the SQL.
        cmd.Parameters.AddRange(whereParams.ToArray())

        Try
            cn.Open()
            dr = cmd.ExecuteReader
            ' Row mapping is identical to Load, so a change to one has to be repeated in the other
            ' to keep both loaders producing the same clsExam.
            While dr.Read
                CurrentExam = New clsExam
                CurrentExam.Id = IIf(IsDBNull(dr.Item("idExam")), 0, dr.Item("idExam"))
                CurrentExam.EvaluationFormatType = IIf(IsDBNull(dr.Item("EvaluationFormatType")), 0, dr.Item("EvaluationFormatType"))
                CurrentExam.ExamTitle = IIf(IsDBNull(dr.Item("ExamTitle")), "", dr.Item("ExamTitle"))
                If (IsDBNull(dr.Item("GenerationDate"))) Then
                    CurrentExam.GenerationDate = "1900-01-01"
                Else
                    CurrentExam.GenerationDate = dr.Item("GenerationDate")
                End If
                If (IsDBNull(dr.Item("ApplyDate"))) Then
                    CurrentExam.ApplyDate = "1900-01-01"
                Else
                    CurrentExam.ApplyDate = dr.Item("ApplyDate")
                End If
                If (IsDBNull(dr.Item("ValidStartTime"))) Then
                    CurrentExam.ValidStartTime = "1900-01-01"
                Else
                    CurrentExam.ValidStartTime = dr.Item("ValidStartTime")
                End If
                If (IsDBNull(dr.Item("ValidEndTime"))) Then
                    CurrentExam.ValidEndTime = "1900-01-01"
                Else
                    CurrentExam.ValidEndTime = dr.Item("ValidEndTime")
                End If

                CurrentExam.ExamGenerationType = IIf(IsDBNull(dr.Item("ExamGenerationType")), 0, dr.Item("ExamGenerationType"))
                CurrentExam.ExamFormatType.Id = IIf(IsDBNull(dr.Item("ExamFormatType")), 0, dr.Item("ExamFormatType"))
                If (IsDBNull(dr.Item("ExamFormatType"))) Then
                    'Do Nothing
                Else
                    CurrentExam.ExamFormatType.Load()
                End If
                CurrentExam.TimeLimitType = IIf(IsDBNull(dr.Item("TimeLimitType")), 0, dr.Item("TimeLimitType"))
                CurrentExam.TimeLimit = IIf(IsDBNull(dr.Item("TimeLimit")), 0, dr.Item("TimeLimit"))
                CurrentExam.Origin = IIf(IsDBNull(dr.Item("Origin")), 0, dr.Item("Origin"))
                If (IsDBNull(dr.Item("StartTime"))) Then
                    CurrentExam.StartTime = "1900-01-01"
                Else
                    CurrentExam.StartTime = dr.Item("StartTime")
                End If
                If (IsDBNull(dr.Item("EndTime"))) Then
                    CurrentExam.EndTime = "1900-01-01"
                Else
                    CurrentExam.EndTime = dr.Item("EndTime")
                End If
                CurrentExam.KeyWord = IIf(IsDBNull(dr.Item("KeyWord")), "", dr.Item("KeyWord"))
                CurrentExam.SeeFinalEvaluation = IIf(IsDBNull(dr.Item("SeeFinalEvaluation")), False, dr.Item("SeeFinalEvaluation"))
                CurrentExam.ExamWelcomeMessage = IIf(IsDBNull(dr.Item("ExamWelcomeMessage")), "", dr.Item("ExamWelcomeMessage"))
                CurrentExam.ExamEndingMessage = IIf(IsDBNull(dr.Item("ExamEndingMessage")), "", dr.Item("ExamEndingMessage"))
                CurrentExam.QuizTemplate = IIf(IsDBNull(dr.Item("QuizTemplate")), "", dr.Item("QuizTemplate"))
                CurrentExam.Class1.Id = IIf(IsDBNull(dr.Item("idClass")), 0, dr.Item("idClass"))
                CurrentExam.Student.Id = IIf(IsDBNull(dr.Item("idStudent")), 0, dr.Item("idStudent"))
                CurrentExam.TAG = IIf(IsDBNull(dr.Item("TAG")), "", dr.Item("TAG"))
                CurrentExam.OnTheNet = IIf(IsDBNull(dr.Item("OntheNet")), False, dr.Item("OntheNet"))
                CurrentExam.Answered = IIf(IsDBNull(dr.Item("Answered")), False, dr.Item("Answered"))
                CurrentExam.OutOfUse = IIf(IsDBNull(dr.Item("OutOfUse")), False, dr.Item("OutOfUse"))
                CurrentExam.ExamWelcomeMessage2 = IIf(IsDBNull(dr.Item("ExamWelcomeMessage2")), "", dr.Item("ExamWelcomeMessage2"))
                CurrentExam.ReturnQuestion = IIf(IsDBNull(dr.Item("ReturnQuestion")), False, dr.Item("ReturnQuestion"))
                CurrentExam.Result = IIf(IsDBNull(dr.Item("Dummy03")), 0.0, dr.Item("Dummy03"))
                Add(CurrentExam)
                CurrentExam = Nothing
            End While
            dr = Nothing
            cmd.Dispose()

            ' Unlike Load, this checks State before closing.
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            cn = Nothing

        Catch ex As Exception
            cmd.Dispose()

            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            cn = Nothing
            ' The prefix uses the runtime type name, so a class derived from this collection would
            ' report its own name.
            Throw New Exception(Me.GetType().ToString & ".LoadBy: " & ex.Message, ex)
        End Try
    End Sub

End Class
