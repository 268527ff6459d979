''' <summary>
''' Carries one row of the column order query: the class, the evaluation category, its Number,
''' Weight and Process values, the ColumnNumber it occupies and its TAG. It holds no database logic.
''' clsEvaluationCategoryColumnOrderCol.Load creates one per row and fills every property, with
''' database nulls already turned into 0 or an empty string. New and Clear set the same defaults, 0
''' for each number and an empty string for TAG. Unlike clsEvaluationCategory.TAG, this TAG setter
''' accepts any length.
''' </summary>
Public Class clsEvaluationCategoryColumnOrder

#Region "Propiedades"

    Private wpidClass As UInteger
    Public Property idClass() As UInteger
        Get
            Return wpidClass
        End Get
        Set(ByVal value As UInteger)
            wpidClass = value
        End Set
    End Property

    Private wpidEvaluationCategory As UInteger
    Public Property idEvaluationCategory() As UInteger
        Get
            Return wpidEvaluationCategory
        End Get
        Set(ByVal value As UInteger)
            wpidEvaluationCategory = value
        End Set
    End Property

    Private wpNumber As UInteger
    Public Property Number() As UInteger
        Get
            Return wpNumber
        End Get
        Set(ByVal value As UInteger)
            wpNumber = value
        End Set
    End Property

    Private wpWeight As Double
    Public Property Weight() As Double
        Get
            Return wpWeight
        End Get
        Set(ByVal value As Double)
            wpWeight = value
        End Set
    End Property

    Private wpProcess As Int16
    Public Property Process() As Int16
        Get
            Return wpProcess
        End Get
        Set(ByVal value As Int16)
            wpProcess = value
        End Set
    End Property

    Private wpColumnNumber As Int16
    Public Property ColumnNumber() As Int16
        Get
            Return wpColumnNumber
        End Get
        Set(ByVal value As Int16)
            wpColumnNumber = value
        End Set
    End Property

    Private wpTAG As String
    Public Property TAG() As String
        Get
            Return wpTAG
        End Get
        Set(ByVal value As String)
            wpTAG = value
        End Set
    End Property

#End Region

    Public Sub New()
        wpidClass = 0
        wpidEvaluationCategory = 0
        wpNumber = 0
        wpWeight = 0
        wpProcess = 0
        wpColumnNumber = 0
        wpTAG = ""
    End Sub


    Public Sub Clear()
        wpidClass = 0
        wpidEvaluationCategory = 0
        wpNumber = 0
        wpWeight = 0
        wpProcess = 0
        wpColumnNumber = 0
        wpTAG = ""
    End Sub

End Class
