''' <summary>
''' One exam format type. Description can only be set by Load, which derives it from Id.
''' </summary>
Public Class clsExamFormatType
#Region "Propiedades."
    '===========================================================================
    '   Declaraciones privadas.
    '===========================================================================
    Private wpId As Integer
    Private wpDescription As String


    '===========================================================================
    '   Propiedad Id.
    '===========================================================================
    Public Property Id() As Integer
        Get
            Return wpId
        End Get
        Set(ByVal Value As Integer)
            wpId = Value
        End Set
    End Property

    '===========================================================================
    '   Propiedad Description.
    '===========================================================================
    Public ReadOnly Property Description() As String
        Get
            Return wpDescription
        End Get
    End Property

#End Region

#Region "Constructor/Destructor"
    ''' <summary>
    ''' Id 0 matches no case in Load, so a new object has an empty Description until Id is set and
    ''' Load is called.
    ''' </summary>
    Public Sub New()
        '====================================================
        ' Procedure	:	New
        ' Purpose	:	Constructor
        ' Inputs	:   
        ' Globals   :	Ninguno
        ' Returns	:
        ' Date/Time	:	Feb 28, 2012
        ' History	:	short description of any modifications to this
        '               procedure along with when and whom.
        '===============================================================================
        ' Parameters:
        '===============================================================================
        wpId = 0
        wpDescription = ""
    End Sub

    Public Sub Dispose()
        '====================================================
        ' Procedure	:	Dispose
        ' Purpose	:	Dispose
        ' Inputs	:   
        ' Globals   :	Ninguno
        ' Returns	:
        ' Date/Time	:	Feb 28, 2012
        ' History	:	short description of any modifications to this
        '               procedure along with when and whom.
        '===============================================================================
        ' Parameters:
        '===============================================================================
        wpId = 0
        wpDescription = ""
    End Sub

#End Region

#Region "Procedimientos"

    ''' <summary>
    ''' Sets Description to the name of the enum member whose value equals Id. For example, an Id
    ''' equal to Guia_Estudio yields "Guia_Estudio", underscore included. An unmatched Id leaves
    ''' Description unchanged.
    ''' </summary>
    Public Sub Load()
        '====================================================
        ' Procedure	:	Load
        ' Purpose	:	Este metodo carga el objeto
        '
        ' Inputs	:   
        ' Globals   :	Ninguno
        ' Returns	:
        ' Date/Time	:	Feb 28, 2012
        ' History	:	short description of any modifications to this
        '               procedure along with when and whom.
        '===============================================================================
        ' Parameters:
        '===============================================================================
        Select Case wpId
            ' The Integer Id is compared with the enum member's underlying value, so the ids
            ' produced by the collection's loop have to match those values.
            Case clsEnums.wgEnum_ExamFormatType.Evaluacion
                wpDescription = clsEnums.wgEnum_ExamFormatType.Evaluacion.ToString
            Case clsEnums.wgEnum_ExamFormatType.Educativo
                wpDescription = clsEnums.wgEnum_ExamFormatType.Educativo.ToString
            Case clsEnums.wgEnum_ExamFormatType.Guia_Estudio
                wpDescription = clsEnums.wgEnum_ExamFormatType.Guia_Estudio.ToString
            Case clsEnums.wgEnum_ExamFormatType.Simulacion
                wpDescription = clsEnums.wgEnum_ExamFormatType.Simulacion.ToString
        End Select
    End Sub
#End Region
End Class
