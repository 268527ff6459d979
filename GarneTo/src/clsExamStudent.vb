' Holds one result row for a student's exam: the exam's identity, title and dates, the student's
' identity and name, and the weighted average. clsExamStudentCol.LoadBy creates one instance per
' query row and fills it through the properties. The constructor and that loader use the same
' fixed sentinel date for a missing date, so callers can detect an unset date by comparing against
' it.
Imports System.Data.OleDb
Public Class clsExamStudent

    Private wpIdExam As UInt32
    Private wpExamName As String
    Private wpApplicationDate As Date
    Private wpGenerationDate As Date
    Private wpIdStudent As UInt32
    Private wpStudentName As String
    Private wpAverage As Double

#Region "Properties definition"
    Public Property IdExam() As UInt32
        Get
            Return (wpIdExam)
        End Get
        Set(ByVal value As UInt32)
            wpIdExam = value
        End Set
    End Property
    Public Property ExamName() As String
        Get
            Return (wpExamName)
        End Get
        Set(ByVal value As String)
            wpExamName = value
        End Set
    End Property
    Public Property ApplicationDate() As Date
        Get
            Return (wpApplicationDate)
        End Get
        Set(ByVal value As Date)
            wpApplicationDate = value
        End Set
    End Property
    Public Property GenerationDate() As Date
        Get
            Return (wpGenerationDate)
        End Get
        Set(ByVal value As Date)
            wpGenerationDate = value
        End Set
    End Property
    Public Property IdStudent() As UInt32
        Get
            Return (wpIdStudent)
        End Get
        Set(ByVal value As UInt32)
            wpIdStudent = value
        End Set
    End Property
    Public Property StudentName() As String
        Get
            Return (wpStudentName)
        End Get
        Set(ByVal value As String)
            wpStudentName = value
        End Set
    End Property
    Public Property Average() As Double
        Get
            Return (wpAverage)
        End Get
        Set(ByVal value As Double)
            wpAverage = value
        End Set
    End Property

#End Region

#Region "Constructor definition"
    Public Sub New()
        wpIdExam = 0
        wpExamName = ""
        ' The string literal is converted to Date implicitly at run time; LoadBy assigns the same
        ' literal when a date column is null.
        wpApplicationDate = "1900-01-01"
        wpGenerationDate = "1900-01-01"
        wpIdStudent = 0
        wpStudentName = ""
        wpAverage = 0
    End Sub
#End Region

#Region "Dispose definition"
    Public Sub Dispose()
        ' Assigning Nothing resets each field to its type's default: zero for the numbers, the
        ' minimum Date for the dates and a null reference for the strings, which differs from the
        ' constructor's values.
        wpIdExam = Nothing
        wpExamName = Nothing
        wpApplicationDate = Nothing
        wpGenerationDate = Nothing
        wpIdStudent = Nothing
        wpStudentName = Nothing
        wpAverage = Nothing
    End Sub
#End Region

End Class
