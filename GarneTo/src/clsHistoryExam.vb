''' <summary>
''' One row of tblHistoryExam: the copy of an exam kept for its history, with the names of its
''' subject, theme, student, school and instructor as text. Result holds the score kept in [Dummy03].
''' </summary>
Public Class clsHistoryExam

#Region "Atributos"

    Private wpidExam As UInt32
    Private wpidSchool As UInt32
    Private wpidClass As UInt32
    Private wpidStudent As UInt32
    Private wpTAG As String
    ''' <summary>
    ''' Each Byte field holds 0 to 255, and the class stores the code as given without reading its
    ''' meaning. Assigning a wider integer outside that range through the property fails with an
    ''' OverflowException at the conversion, before the setter body runs.
    ''' </summary>
    Private wpEvaluationFormatType As Byte
    Private wpExamTitle As String
    ''' <summary>
    ''' Date has no empty state, so these date fields and the StartTime and EndTime fields further
    ''' down get a fixed placeholder from the constructor. They do not keep the type's own default.
    ''' </summary>
    Private wpGenerationDate As Date
    Private wpApplyDate As Date
    Private wpValidStartTime As Date
    Private wpValidEndTime As Date
    Private wpExamGenerationType As Byte
    Private wpExamFormatType As Byte
    Private wpTimeLimitType As Byte
    ''' <summary>
    ''' TimeLimit is a plain Integer with no unit or sign check here, so zero or a negative value is
    ''' kept exactly as set. TimeLimitType sits beside it, but nothing links the two.
    ''' </summary>
    Private wpTimeLimit As Integer
    Private wpOrigin As Byte
    Private wpStartTime As Date
    Private wpEndTime As Date
    Private wpKeyWord As String
    ''' <summary>
    ''' SeeFinalEvaluation is only stored. Nothing in this class reads it, so Result stays readable
    ''' whatever this flag holds.
    ''' </summary>
    Private wpSeeFinalEvaluation As Boolean
    ''' <summary>
    ''' ExamWelcomeMessage and ExamWelcomeMessage2 are two independent strings. Neither falls back
    ''' to the other when it is empty.
    ''' </summary>
    Private wpExamWelcomeMessage As String
    Private wpExamWelcomeMessage2 As String
    Private wpExamEndingMessage As String
    Private wpQuizTemplate As String
    Private wpOnTheNet As Boolean
    Private wpAnswered As Boolean
    ''' <summary>
    ''' These texts sit beside the numeric ids, but nothing keeps SchoolName in step with idSchool
    ''' or StudentName with idStudent. Whoever fills the object must set both sides to match.
    ''' </summary>
    Private wpSubject As String
    Private wpTheme As String
    Private wpStudentName As String
    Private wpStudentControlNumber As String
    Private wpStudentEmail As String
    Private wpSchoolName As String
    Private wpInstructorName As String
    ''' <summary>
    ''' The twelve instruction strings below, one per property, all start empty. The class never
    ''' picks among them, so choosing the one that fits a question is left to the calling code.
    ''' </summary>
    Private wpInstructionsTrueFalse As String
    Private wpInstructionsYesNo As String
    Private wpInstructionsMCh1 As String
    Private wpInstructionsMChN As String
    Private wpInstructionsOpen As String
    Private wpInstructionsEssay As String
    Private wpInstructionsComplete As String
    Private wpInstructionsMatching As String
    Private wpInstructionsSequence As String
    Private wpInstructionsUnderstanding As String
    Private wpInstructionsOpenFormula As String
    Private wpInstructionsMChFormula As String
    ''' <summary>
    ''' Result starts at zero. An instance whose score was never loaded therefore reads the same as
    ''' one that holds a real score of zero.
    ''' </summary>
    Private wpResult As Double

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Every property in this region works the same way. The getter returns its backing field, and
    ''' the setter stores the value unchanged, with no validation, range check or change notice. Any
    ''' rule about valid values must be kept by the code that fills or saves the object.
    ''' </summary>
    Public Property idExam() As UInt32
        Get
            Return wpidExam
        End Get
        Set(ByVal value As UInt32)
            wpidExam = value
        End Set
    End Property

    Public Property idSchool() As UInt32
        Get
            Return wpidSchool
        End Get
        Set(ByVal value As UInt32)
            wpidSchool = value
        End Set
    End Property

    Public Property idClass() As UInt32
        Get
            Return wpidClass
        End Get
        Set(ByVal value As UInt32)
            wpidClass = value
        End Set
    End Property

    Public Property idStudent() As UInt32
        Get
            Return wpidStudent
        End Get
        Set(ByVal value As UInt32)
            wpidStudent = value
        End Set
    End Property

    ''' <summary>
    ''' The setter also accepts Nothing. After that, the getter returns Nothing instead of the empty
    ''' string the constructor set, so code that joins or measures TAG should expect either.
    ''' </summary>
    Public Property TAG() As String
        Get
            Return wpTAG
        End Get
        Set(ByVal value As String)
            wpTAG = value
        End Set
    End Property

    Public Property EvaluationFormatType() As Byte
        Get
            Return wpEvaluationFormatType
        End Get
        Set(ByVal value As Byte)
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

    ''' <summary>
    ''' ValidStartTime and ValidEndTime form one time window, and StartTime and EndTime form
    ''' another. None of these setters checks that a start comes before its end or that one window
    ''' lies inside the other.
    ''' </summary>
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

    Public Property ExamGenerationType() As Byte
        Get
            Return wpExamGenerationType
        End Get
        Set(ByVal value As Byte)
            wpExamGenerationType = value
        End Set
    End Property

    Public Property ExamFormatType() As Byte
        Get
            Return wpExamFormatType
        End Get
        Set(ByVal value As Byte)
            wpExamFormatType = value
        End Set
    End Property

    Public Property TimeLimitType() As Byte
        Get
            Return wpTimeLimitType
        End Get
        Set(ByVal value As Byte)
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

    Public Property Origin() As Byte
        Get
            Return wpOrigin
        End Get
        Set(ByVal value As Byte)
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

    Public Property ExamWelcomeMessage2() As String
        Get
            Return wpExamWelcomeMessage2
        End Get
        Set(ByVal value As String)
            wpExamWelcomeMessage2 = value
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

    ''' <summary>
    ''' QuizTemplate is kept as opaque text. This class neither parses it nor checks that it is well
    ''' formed.
    ''' </summary>
    Public Property QuizTemplate() As String
        Get
            Return wpQuizTemplate
        End Get
        Set(ByVal value As String)
            wpQuizTemplate = value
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

    ''' <summary>
    ''' Answered is an independent flag. Setting it does not touch Result, StartTime or EndTime, so
    ''' a row can be marked answered while still holding a zero score and placeholder times.
    ''' </summary>
    Public Property Answered() As Boolean
        Get
            Return wpAnswered
        End Get
        Set(ByVal value As Boolean)
            wpAnswered = value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return wpSubject
        End Get
        Set(ByVal value As String)
            wpSubject = value
        End Set
    End Property

    Public Property Theme() As String
        Get
            Return wpTheme
        End Get
        Set(ByVal value As String)
            wpTheme = value
        End Set
    End Property

    Public Property StudentName() As String
        Get
            Return wpStudentName
        End Get
        Set(ByVal value As String)
            wpStudentName = value
        End Set
    End Property

    Public Property StudentControlNumber() As String
        Get
            Return wpStudentControlNumber
        End Get
        Set(ByVal value As String)
            wpStudentControlNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The e-mail text is stored as given, with no format check.
    ''' </summary>
    Public Property StudentEmail() As String
        Get
            Return wpStudentEmail
        End Get
        Set(ByVal value As String)
            wpStudentEmail = value
        End Set
    End Property

    Public Property SchoolName() As String
        Get
            Return wpSchoolName
        End Get
        Set(ByVal value As String)
            wpSchoolName = value
        End Set
    End Property

    Public Property InstructorName() As String
        Get
            Return wpInstructorName
        End Get
        Set(ByVal value As String)
            wpInstructorName = value
        End Set
    End Property

    Public Property InstructionsTrueFalse() As String
        Get
            Return wpInstructionsTrueFalse
        End Get
        Set(ByVal value As String)
            wpInstructionsTrueFalse = value
        End Set
    End Property

    Public Property InstructionsYesNo() As String
        Get
            Return wpInstructionsYesNo
        End Get
        Set(ByVal value As String)
            wpInstructionsYesNo = value
        End Set
    End Property

    Public Property InstructionsMCh1() As String
        Get
            Return wpInstructionsMCh1
        End Get
        Set(ByVal value As String)
            wpInstructionsMCh1 = value
        End Set
    End Property

    Public Property InstructionsMChN() As String
        Get
            Return wpInstructionsMChN
        End Get
        Set(ByVal value As String)
            wpInstructionsMChN = value
        End Set
    End Property

    Public Property InstructionsOpen() As String
        Get
            Return wpInstructionsOpen
        End Get
        Set(ByVal value As String)
            wpInstructionsOpen = value
        End Set
    End Property

    Public Property InstructionsEssay() As String
        Get
            Return wpInstructionsEssay
        End Get
        Set(ByVal value As String)
            wpInstructionsEssay = value
        End Set
    End Property

    Public Property InstructionsComplete() As String
        Get
            Return wpInstructionsComplete
        End Get
        Set(ByVal value As String)
            wpInstructionsComplete = value
        End Set
    End Property

    Public Property InstructionsMatching() As String
        Get
            Return wpInstructionsMatching
        End Get
        Set(ByVal value As String)
            wpInstructionsMatching = value
        End Set
    End Property

    Public Property InstructionsSequence() As String
        Get
            Return wpInstructionsSequence
        End Get
        Set(ByVal value As String)
            wpInstructionsSequence = value
        End Set
    End Property

    Public Property InstructionsUnderstanding() As String
        Get
            Return wpInstructionsUnderstanding
        End Get
        Set(ByVal value As String)
            wpInstructionsUnderstanding = value
        End Set
    End Property

    Public Property InstructionsOpenFormula() As String
        Get
            Return wpInstructionsOpenFormula
        End Get
        Set(ByVal value As String)
            wpInstructionsOpenFormula = value
        End Set
    End Property

    Public Property InstructionsMChFormula() As String
        Get
            Return wpInstructionsMChFormula
        End Get
        Set(ByVal value As String)
            wpInstructionsMChFormula = value
        End Set
    End Property

    ''' <summary>
    ''' The setter takes any Double, including negative values, NaN or infinity, and stores it
    ''' without rounding.
    ''' </summary>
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
    ''' The constructor gives every field a defined value, so a new row can be read before loading
    ''' without meeting null strings. Identifiers, codes, the time limit and Result become zero,
    ''' strings become empty, Booleans become False and each date gets the same placeholder.
    ''' </summary>
    Public Sub New()
        ' Zero is the "no key yet" state for all four UInt32 identifiers. A caller that saves the
        ' object must assign real keys first, because this class does not tell a real key from the
        ' default.
        wpidExam = 0
        wpidSchool = 0
        wpidClass = 0
        wpidStudent = 0
        ' An empty string, not Nothing, is the starting state of every text property. Reading a
        ' new instance therefore never returns Nothing unless a setter later stores it.
        wpTAG = ""
        wpEvaluationFormatType = 0
        wpExamTitle = ""
        ' This placeholder, not Date.MinValue or Nothing, is what an unset date holds on a new
        ' instance. Code that tests for an unset date must compare against this same value, and
        ' changing it here changes that test for all six date fields, since each uses the same
        ' literal.
        wpGenerationDate = #1/1/1900#
        wpApplyDate = #1/1/1900#
        wpValidStartTime = #1/1/1900#
        wpValidEndTime = #1/1/1900#
        wpExamGenerationType = 0
        wpExamFormatType = 0
        wpTimeLimitType = 0
        ' The time limit starts at zero, as does TimeLimitType. A caller cannot tell an unset
        ' limit from one deliberately set to zero without other information.
        wpTimeLimit = 0
        wpOrigin = 0
        wpStartTime = #1/1/1900#
        wpEndTime = #1/1/1900#
        wpKeyWord = ""
        wpSeeFinalEvaluation = False
        wpExamWelcomeMessage = ""
        wpExamWelcomeMessage2 = ""
        wpExamEndingMessage = ""
        wpQuizTemplate = ""
        wpOnTheNet = False
        ' OnTheNet and Answered start False. This is the same as the Boolean default, but written
        ' out so every field in the class gets an explicit starting value here.
        wpAnswered = False
        wpSubject = ""
        wpTheme = ""
        wpStudentName = ""
        wpStudentControlNumber = ""
        wpStudentEmail = ""
        wpSchoolName = ""
        wpInstructorName = ""
        wpInstructionsTrueFalse = ""
        wpInstructionsYesNo = ""
        wpInstructionsMCh1 = ""
        wpInstructionsMChN = ""
        wpInstructionsOpen = ""
        wpInstructionsEssay = ""
        wpInstructionsComplete = ""
        wpInstructionsMatching = ""
        wpInstructionsSequence = ""
        wpInstructionsUnderstanding = ""
        wpInstructionsOpenFormula = ""
        wpInstructionsMChFormula = ""
        ' Result is reset last, and the constructor has no other steps, so the order of these
        ' assignments has no effect. Any one of them can be moved or changed without touching the
        ' others.
        wpResult = 0
    End Sub

#End Region

End Class
