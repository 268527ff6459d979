Imports System.Data.OleDb
''' <summary>
''' One row of tblExam. Load reads it by Id, retired or not, mapped as clsExamsCol.Load maps a row;
''' Result holds the score kept in column [Dummy03].
''' </summary>
Public Class clsExam

#Region "Atributos"

    ''' <summary>
    ''' wpId is the key Load searches on, and it is also rewritten from the row that Load finds.
    ''' </summary>
    Private wpId As UInt32
    ''' <summary>
    ''' The enum fields hold the number stored in their columns; 0 is what both Dispose and a NULL
    ''' column give them.
    ''' </summary>
    Private wpEvaluationFormatType As clsEnums.wgEnum_ExamEvaluationFormatType
    ''' <summary>
    ''' Text fields never hold Nothing after Dispose or Load, because both use "" for missing text.
    ''' </summary>
    Private wpExamTitle As String
    Private wpGenerationDate As Date
    Private wpApplyDate As Date
    Private wpValidStartTime As Date
    Private wpValidEndTime As Date
    Private wpExamGenerationType As clsEnums.wgEnum_ExamGenerationType
    ''' <summary>
    ''' Unlike the other related objects, this one is loaded by Load itself when its column is not
    ''' NULL, not just given an Id.
    ''' </summary>
    Private wpExamFormatType As clsExamFormatType
    Private wpTimeLimitType As clsEnums.wgEnum_ExamTimeLimitType
    ''' <summary>
    ''' TimeLimit is an Integer; the column value is converted on assignment, with 0 for NULL.
    ''' </summary>
    Private wpTimeLimit As Integer
    Private wpOrigin As clsEnums.wgEnum_ExamOrigin
    Private wpStartTime As Date
    Private wpEndTime As Date
    Private wpKeyWord As String
    Private wpSeeFinalEvaluation As Boolean
    Private wpExamWelcomeMessage As String
    Private wpExamEndingMessage As String
    Private wpQuizTemplate As String
    ''' <summary>
    ''' Class1 and Student get only their Id from Load; their own Load is not called here, so their
    ''' other fields stay at their defaults.
    ''' </summary>
    Private wpClass1 As clsClass
    Private wpStudent As clsStudent
    Private wpTAG As String
    Private wpExamWelcomeMessage2 As String
    Private wpOnTheNet As Boolean
    Private wpAnswered As Boolean
    Private wpOutOfUse As Boolean
    Private wpReturnQuestion As Boolean
    ''' <summary>
    ''' A Double filled from [Dummy03] with 0.0 for NULL, so a NULL score and a score of 0 read the
    ''' same.
    ''' </summary>
    Private wpResult As Double

    ''' <summary>
    ''' The select lists [IdExam] while Load asks the reader for "idExam"; the data reader's name
    ''' lookup falls back to a case-insensitive match, so both name the same column. The single ?
    ''' takes wpId.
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
                                    " ,         [StartTime] " & _
                                    " ,         [EndTime] " & _
                                    " ,         [KeyWord] " & _
                                    " ,         [SeeFinalEvaluation] " & _
                                    " ,         [ExamWelcomeMessage] " & _
                                    " ,         [ExamEndingMessage] " & _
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
                                    " FROM      tblExam " & _
                                    " WHERE     [idExam] = ? "

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Set Id before Load; it is the only value Load reads from the object. Setters here only store
    ''' the value, and nothing in this class writes back to tblExam.
    ''' </summary>
    Public Property Id() As UInt32
        Get
            Return wpId
        End Get
        Set(ByVal value As UInt32)
            wpId = value
        End Set
    End Property

    Public Property EvaluationFormatType() As clsEnums.wgEnum_ExamEvaluationFormatType
        Get
            Return wpEvaluationFormatType
        End Get
        Set(ByVal value As clsEnums.wgEnum_ExamEvaluationFormatType)
            wpEvaluationFormatType = value
        End Set
    End Property

    Public Property ExamTitle() As String
        Get
            Return wpExamTitle
        End Get
        Set(ByVal value As String)
            wpExamTitle = value
        End Set
    End Property

    Public Property GenerationDate() As Date
        Get
            Return wpGenerationDate
        End Get
        Set(ByVal value As Date)
            wpGenerationDate = value
        End Set
    End Property

    Public Property ApplyDate() As Date
        Get
            Return wpApplyDate
        End Get
        Set(ByVal value As Date)
            wpApplyDate = value
        End Set
    End Property

    Public Property ValidStartTime() As Date
        Get
            Return wpValidStartTime
        End Get
        Set(ByVal value As Date)
            wpValidStartTime = value
        End Set
    End Property

    Public Property ValidEndTime() As Date
        Get
            Return wpValidEndTime
        End Get
        Set(ByVal value As Date)
            wpValidEndTime = value
        End Set
    End Property

    Public Property ExamGenerationType() As clsEnums.wgEnum_ExamGenerationType
        Get
            Return wpExamGenerationType
        End Get
        Set(ByVal value As clsEnums.wgEnum_ExamGenerationType)
            wpExamGenerationType = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to Nothing makes Load fail at the Id assignment; the Catch then resets the
    ''' exam, which creates a new format-type object.
    ''' </summary>
    Public Property ExamFormatType() As clsExamFormatType
        Get
            Return wpExamFormatType
        End Get
        Set(ByVal value As clsExamFormatType)
            wpExamFormatType = value
        End Set
    End Property

    Public Property TimeLimitType() As clsEnums.wgEnum_ExamTimeLimitType
        Get
            Return wpTimeLimitType
        End Get
        Set(ByVal value As clsEnums.wgEnum_ExamTimeLimitType)
            wpTimeLimitType = value
        End Set
    End Property

    Public Property TimeLimit() As Integer
        Get
            Return wpTimeLimit
        End Get
        Set(ByVal value As Integer)
            wpTimeLimit = value
        End Set
    End Property

    Public Property Origin() As clsEnums.wgEnum_ExamOrigin
        Get
            Return wpOrigin
        End Get
        Set(ByVal value As clsEnums.wgEnum_ExamOrigin)
            wpOrigin = value
        End Set
    End Property

    Public Property StartTime() As Date
        Get
            Return wpStartTime
        End Get
        Set(ByVal value As Date)
            wpStartTime = value
        End Set
    End Property

    Public Property EndTime() As Date
        Get
            Return wpEndTime
        End Get
        Set(ByVal value As Date)
            wpEndTime = value
        End Set
    End Property

    Public Property KeyWord() As String
        Get
            Return wpKeyWord
        End Get
        Set(ByVal value As String)
            wpKeyWord = value
        End Set
    End Property

    Public Property SeeFinalEvaluation() As Boolean
        Get
            Return wpSeeFinalEvaluation
        End Get
        Set(ByVal value As Boolean)
            wpSeeFinalEvaluation = value
        End Set
    End Property

    Public Property ExamWelcomeMessage() As String
        Get
            Return wpExamWelcomeMessage
        End Get
        Set(ByVal value As String)
            wpExamWelcomeMessage = value
        End Set
    End Property

    Public Property ExamEndingMessage() As String
        Get
            Return wpExamEndingMessage
        End Get
        Set(ByVal value As String)
            wpExamEndingMessage = value
        End Set
    End Property

    Public Property QuizTemplate() As String
        Get
            Return wpQuizTemplate
        End Get
        Set(ByVal value As String)
            wpQuizTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' As with ExamFormatType, Load writes the Id of Class1 and Student, so neither may be Nothing
    ''' when Load runs.
    ''' </summary>
    Public Property Class1() As clsClass
        Get
            Return wpClass1
        End Get
        Set(ByVal value As clsClass)
            wpClass1 = value
        End Set
    End Property

    Public Property Student() As clsStudent
        Get
            Return wpStudent
        End Get
        Set(ByVal value As clsStudent)
            wpStudent = value
        End Set
    End Property

    Public Property TAG() As String
        Get
            Return wpTAG
        End Get
        Set(ByVal value As String)
            wpTAG = value
        End Set
    End Property

    Public Property ExamWelcomeMessage2() As String
        Get
            Return wpExamWelcomeMessage2
        End Get
        Set(ByVal value As String)
            wpExamWelcomeMessage2 = value
        End Set
    End Property

    Public Property OnTheNet() As Boolean
        Get
            Return wpOnTheNet
        End Get
        Set(ByVal value As Boolean)
            wpOnTheNet = value
        End Set
    End Property

    Public Property Answered() As Boolean
        Get
            Return wpAnswered
        End Get
        Set(ByVal value As Boolean)
            wpAnswered = value
        End Set
    End Property

    Public Property OutOfUse() As Boolean
        Get
            Return wpOutOfUse
        End Get
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

    Public Property ReturnQuestion() As Boolean
        Get
            Return wpReturnQuestion
        End Get
        Set(ByVal value As Boolean)
            wpReturnQuestion = value
        End Set
    End Property

    Public Property Result() As Double
        Get
            Return wpResult
        End Get
        Set(ByVal value As Double)
            wpResult = value
        End Set
    End Property

#End Region

#Region "Constructor y Destructor"

    ''' <summary>
    ''' Dispose does the construction work, so new and reset exams start from the same defaults.
    ''' </summary>
    Public Sub New()
        Call Dispose()
    End Sub

    ''' <summary>
    ''' Resets every field in place to its default; related objects get fresh instances, never
    ''' Nothing. It touches no connection.
    ''' </summary>
    Public Sub Dispose()
        wpId = 0
        wpEvaluationFormatType = 0
        wpExamTitle = ""
        ' 1900-01-01 is the no-date value for every date field, the same value Load uses for a
        ' NULL column.
        wpGenerationDate = #1/1/1900#
        wpApplyDate = #1/1/1900#
        wpValidStartTime = #1/1/1900#
        wpValidEndTime = #1/1/1900#
        wpExamGenerationType = 0
        ' A reset builds new related objects instead of clearing the old ones, so objects a caller
        ' got before the reset are no longer part of this exam.
        wpExamFormatType = New clsExamFormatType
        wpTimeLimitType = 0
        wpTimeLimit = 0
        wpOrigin = 0
        wpStartTime = #1/1/1900#
        wpEndTime = #1/1/1900#
        wpKeyWord = ""
        wpSeeFinalEvaluation = False
        wpExamWelcomeMessage = ""
        wpExamEndingMessage = ""
        wpQuizTemplate = ""
        wpClass1 = New clsClass
        wpStudent = New clsStudent
        wpTAG = ""
        wpExamWelcomeMessage2 = ""
        wpOnTheNet = False
        wpAnswered = False
        wpOutOfUse = False
        wpReturnQuestion = False
        wpResult = 0
    End Sub

#End Region

#Region "Métodos de negocio"

    Public Sub Load()

        ' The connection string is taken from clsGeneral on every call, so it must be set up
        ' before the first Load.
        Dim cn As New OleDbConnection(clsGeneral.ConnectionString)
        Dim cmd As New OleDbCommand(wpSelectQry, cn)
        Dim reader As OleDbDataReader
        ' Only the position counts: this value fills the single ? in wpSelectQry.
        cmd.Parameters.AddWithValue("@Id", wpId)

        Try
            cn.Open()
            cmd.CommandType = CommandType.Text
            ' An Id with no row gives an empty reader, not an error.
            reader = cmd.ExecuteReader
            With reader
                ' When no row matches, the fields keep their previous values.
                Do While .Read
                    ' Each row read overwrites every field, so if more than one row matched, the
                    ' last would win.
                    wpId = IIf(IsDBNull(.Item("idExam")), 0, .Item("idExam"))
                    ' IIf returns Object, and the column's number is converted to the enum on
                    ' assignment, so any stored number is accepted as it is.
                    wpEvaluationFormatType = IIf(IsDBNull(.Item("EvaluationFormatType")), 0, .Item("EvaluationFormatType"))
                    wpExamTitle = IIf(IsDBNull(.Item("ExamTitle")), "", .Item("ExamTitle"))
                    ' Each date column falls back to 1900-01-01, so a NULL and a stored 1900-01-01
                    ' cannot be told apart after loading.
                    wpGenerationDate = IIf(IsDBNull(.Item("GenerationDate")), #1/1/1900#, .Item("GenerationDate"))
                    wpApplyDate = IIf(IsDBNull(.Item("ApplyDate")), #1/1/1900#, .Item("ApplyDate"))
                    wpValidStartTime = IIf(IsDBNull(.Item("ValidStartTime")), #1/1/1900#, .Item("ValidStartTime"))
                    wpValidEndTime = IIf(IsDBNull(.Item("ValidEndTime")), #1/1/1900#, .Item("ValidEndTime"))
                    wpExamGenerationType = IIf(IsDBNull(.Item("ExamGenerationType")), 0, .Item("ExamGenerationType"))
                    wpTimeLimitType = IIf(IsDBNull(.Item("TimeLimitType")), 0, .Item("TimeLimitType"))
                    wpTimeLimit = IIf(IsDBNull(.Item("TimeLimit")), 0, .Item("TimeLimit"))
                    wpOrigin = IIf(IsDBNull(.Item("Origin")), 0, .Item("Origin"))
                    wpStartTime = IIf(IsDBNull(.Item("StartTime")), #1/1/1900#, .Item("StartTime"))
                    wpEndTime = IIf(IsDBNull(.Item("EndTime")), #1/1/1900#, .Item("EndTime"))
                    wpKeyWord = IIf(IsDBNull(.Item("KeyWord")), "", .Item("KeyWord"))
                    ' SeeFinalEvaluation and the later Boolean columns read NULL as False, the
                    ' same value Dispose gives them.
                    wpSeeFinalEvaluation = IIf(IsDBNull(.Item("SeeFinalEvaluation")), False, .Item("SeeFinalEvaluation"))
                    wpExamWelcomeMessage = IIf(IsDBNull(.Item("ExamWelcomeMessage")), "", .Item("ExamWelcomeMessage"))
                    wpExamEndingMessage = IIf(IsDBNull(.Item("ExamEndingMessage")), "", .Item("ExamEndingMessage"))
                    wpQuizTemplate = IIf(IsDBNull(.Item("QuizTemplate")), "", .Item("QuizTemplate"))
                    ' A NULL idClass or idStudent gives Id 0, the same as a freshly reset object.
                    wpClass1.Id = IIf(IsDBNull(.Item("idClass")), 0, .Item("idClass"))
                    wpStudent.Id = IIf(IsDBNull(.Item("idStudent")), 0, .Item("idStudent"))
                    wpTAG = IIf(IsDBNull(.Item("TAG")), "", .Item("TAG"))
                    wpExamWelcomeMessage2 = IIf(IsDBNull(.Item("ExamWelcomeMessage2")), "", .Item("ExamWelcomeMessage2"))
                    wpOnTheNet = IIf(IsDBNull(.Item("OnTheNet")), False, .Item("OnTheNet"))
                    wpAnswered = IIf(IsDBNull(.Item("Answered")), False, .Item("Answered"))
                    wpOutOfUse = IIf(IsDBNull(.Item("OutOfUse")), False, .Item("OutOfUse"))
                    wpReturnQuestion = IIf(IsDBNull(.Item("ReturnQuestion")), False, .Item("ReturnQuestion"))
                    ' The 0.0 literal keeps the NULL case a Double, matching wpResult.
                    wpResult = IIf(IsDBNull(.Item("Dummy03")), 0.0, .Item("Dummy03"))
                    ' As in clsExamsCol: the format type's description is filled only for a stored type.
                    wpExamFormatType.Id = IIf(IsDBNull(.Item("ExamFormatType")), 0, .Item("ExamFormatType"))
                    ' wpExamFormatType.Load runs while this reader and connection are still open;
                    ' an exception from it lands in this method's Catch, which resets the whole
                    ' exam.
                    If Not IsDBNull(.Item("ExamFormatType")) Then wpExamFormatType.Load()
                Loop
                .Close()
            End With
            ' This clean-up runs only on success; the Catch repeats it for failures.
            cmd.Dispose()
            cn.Close()
            cn.Dispose()

        Catch ex As Exception
            ' On failure the object is reset to its defaults before the error is rethrown.
            Call Dispose()
            reader = Nothing
            cmd.Dispose()
            ' The state test avoids closing a connection that never opened, as when cn.Open itself
            ' fails.
            If cn.State = ConnectionState.Open Then cn.Close()
            cn.Dispose()
            ' The new exception keeps ex as InnerException and prefixes its message with the
            ' runtime type name and ".Load: ". Dispose has already reset wpId, so the caller must
            ' set Id again before another Load.
            Throw New Exception(Me.GetType.ToString & ".Load: " & ex.Message, ex)
        End Try

    End Sub

#End Region

End Class
