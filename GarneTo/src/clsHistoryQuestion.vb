''' <summary>
''' One row of tblHistoryQuestion: the copy of a question kept with an exam. Ids are plain numbers.
''' </summary>
Public Class clsHistoryQuestion

#Region "Atributos"

    ''' <summary>
    ''' The five id fields are unsigned 32-bit numbers, so they range from 0 to 4294967295. Under
    ''' Visual Basic's default overflow checking, converting a negative number into one of them
    ''' raises an OverflowException instead of storing it.
    ''' </summary>
    Private wpidExam As UInt32
    Private wpidQuestion As UInt32
    Private wpidReference As UInt32
    Private wpidTheme As UInt32
    Private wpidSubTheme As UInt32
    ''' <summary>
    ''' These text fields start as empty strings, but the setters do not stop Nothing from being
    ''' stored. Callers should not assume a non-null value once any setter has run.
    ''' </summary>
    Private wpQuestionText As String
    Private wpQuestionDetailText As String
    Private wpQuestionExplanation As String
    ''' <summary>
    ''' The class stores any Short in these coded fields without a range check. Whatever meaning the
    ''' values carry is enforced elsewhere, if at all.
    ''' </summary>
    Private wpQuestionFormatType As Short
    ''' <summary>
    ''' The three media flags are independent of each other and of Media. For example, IncludesImage
    ''' can be True while Media is still "", and nothing here keeps them consistent.
    ''' </summary>
    Private wpIncludesVideo As Boolean
    Private wpIncludesAudio As Boolean
    Private wpIncludesImage As Boolean
    Private wpMedia As String
    Private wpOrigin As Short
    Private wpComplexityLevel As Short
    Private wpObligatedInclusion As Boolean
    ''' <summary>
    ''' QuestionTime is a signed Integer with no bound, so zero and negative values are stored
    ''' unchanged.
    ''' </summary>
    Private wpQuestionTime As Integer

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Every property is a direct pass-through to its backing field, with no validation, trimming
    ''' or change notification. A value read back is exactly the last value set.
    ''' </summary>
    Public Property idExam() As UInt32
        Get
            Return wpidExam
        End Get
        Set(ByVal value As UInt32)
            wpidExam = value
        End Set
    End Property

    Public Property idQuestion() As UInt32
        Get
            Return wpidQuestion
        End Get
        Set(ByVal value As UInt32)
            wpidQuestion = value
        End Set
    End Property

    Public Property idReference() As UInt32
        Get
            Return wpidReference
        End Get
        Set(ByVal value As UInt32)
            wpidReference = value
        End Set
    End Property

    Public Property idTheme() As UInt32
        Get
            Return wpidTheme
        End Get
        Set(ByVal value As UInt32)
            wpidTheme = value
        End Set
    End Property

    Public Property idSubTheme() As UInt32
        Get
            Return wpidSubTheme
        End Get
        Set(ByVal value As UInt32)
            wpidSubTheme = value
        End Set
    End Property

    Public Property QuestionText() As String
        Get
            Return wpQuestionText
        End Get
        Set(ByVal value As String)
            wpQuestionText = value
        End Set
    End Property

    Public Property QuestionDetailText() As String
        Get
            Return wpQuestionDetailText
        End Get
        Set(ByVal value As String)
            wpQuestionDetailText = value
        End Set
    End Property

    Public Property QuestionExplanation() As String
        Get
            Return wpQuestionExplanation
        End Get
        Set(ByVal value As String)
            wpQuestionExplanation = value
        End Set
    End Property

    Public Property QuestionFormatType() As Short
        Get
            Return wpQuestionFormatType
        End Get
        Set(ByVal value As Short)
            wpQuestionFormatType = value
        End Set
    End Property

    Public Property IncludesVideo() As Boolean
        Get
            Return wpIncludesVideo
        End Get
        Set(ByVal value As Boolean)
            wpIncludesVideo = value
        End Set
    End Property

    Public Property IncludesAudio() As Boolean
        Get
            Return wpIncludesAudio
        End Get
        Set(ByVal value As Boolean)
            wpIncludesAudio = value
        End Set
    End Property

    Public Property IncludesImage() As Boolean
        Get
            Return wpIncludesImage
        End Get
        Set(ByVal value As Boolean)
            wpIncludesImage = value
        End Set
    End Property

    Public Property Media() As String
        Get
            Return wpMedia
        End Get
        Set(ByVal value As String)
            wpMedia = value
        End Set
    End Property

    Public Property Origin() As Short
        Get
            Return wpOrigin
        End Get
        Set(ByVal value As Short)
            wpOrigin = value
        End Set
    End Property

    Public Property ComplexityLevel() As Short
        Get
            Return wpComplexityLevel
        End Get
        Set(ByVal value As Short)
            wpComplexityLevel = value
        End Set
    End Property

    Public Property ObligatedInclusion() As Boolean
        Get
            Return wpObligatedInclusion
        End Get
        Set(ByVal value As Boolean)
            wpObligatedInclusion = value
        End Set
    End Property

    Public Property QuestionTime() As Integer
        Get
            Return wpQuestionTime
        End Get
        Set(ByVal value As Integer)
            wpQuestionTime = value
        End Set
    End Property

#End Region

#Region "Constructor y Destructor"

    ''' <summary>
    ''' The numeric and Boolean assignments repeat what .NET already gives fresh fields: zero and
    ''' False. The string assignments do change behaviour, because string fields would otherwise
    ''' start as Nothing. For example, a new object's QuestionText.Length returns 0 instead of
    ''' throwing NullReferenceException.
    ''' </summary>
    Public Sub New()
        wpidExam = 0
        wpidQuestion = 0
        wpidReference = 0
        wpidTheme = 0
        wpidSubTheme = 0
        wpQuestionText = ""
        wpQuestionDetailText = ""
        wpQuestionExplanation = ""
        wpQuestionFormatType = 0
        wpIncludesVideo = False
        wpIncludesAudio = False
        wpIncludesImage = False
        ' Media starts empty like the other text fields, so a new object reports no media path
        ' text and all three include flags False.
        wpMedia = ""
        wpOrigin = 0
        wpComplexityLevel = 0
        wpObligatedInclusion = False
        ' After construction every field has a defined value, so the object can be filled property
        ' by property in any order.
        wpQuestionTime = 0
    End Sub

#End Region

End Class
