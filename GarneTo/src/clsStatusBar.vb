' Counts the questions of a subject, and of chosen themes, subthemes or one reference inside it,
' in total and by complexity level, and keeps the figures for a caller to read. The caller sets
' IdSubject and whichever of IdTheme, IdSubtheme or IdReference the scope needs, calls a
' Load_Status method, then reads the matching total and four level properties. Every load fetches
' the whole subject through clsQuestionsCol, narrows it in memory to the scope's ids, stores the
' scope total and hands the narrowed collection to LevelSelection. The methods ending in 2 load
' through LoadFilterForWrittenExam, the others through LoadFilter, and each scope's figures change
' only when that scope is loaded.
Imports System


Public Class clsStatusBar


#Region "Variables y objetos locales"

    ''' <summary>
    ''' Subject id passed to every loader; all scopes are narrowed from this subject's questions, so
    ''' it must be set before any load.
    ''' </summary>
    Private wpIdSubject As UInt32 = 0
    ''' <summary>
    ''' Nothing until the caller assigns it, and the theme loads read its Length, so IdTheme must be
    ''' set before Load_StatusTheme or Load_StatusTheme2 or the call fails with a wrapped exception.
    ''' </summary>
    Private wpIdTheme() As UInt32 = Nothing
    ''' <summary>
    ''' Same rule as the theme ids, for the subtheme loads.
    ''' </summary>
    Private wpIdSubtheme() As UInt32 = Nothing
    ''' <summary>
    ''' Single id with no initializer, so it is 0 until set; Load_StatusReference then keeps the
    ''' questions whose Reference.Id is 0.
    ''' </summary>
    Private wpIdReference As UInt32

    ''' <summary>
    ''' Each total is overwritten on every load, as are the level counters below.
    ''' </summary>
    Private wpSubjectTotalQuestions As Long
    Private wpThemeTotalQuestions As Long
    Private wpSubthemeTotalQuestions As Long
    Private wpReferenceTotalQuestion As Long

    ''' <summary>
    ''' Level counters. LevelSelection sets the scope's four back to zero and counts them afresh, so
    ''' loading the same scope twice gives the same counts.
    ''' </summary>
    Private wpBasicQuestions_Subject As Long = 0
    Private wpIntermediateQuestions_Subject As Long = 0
    Private wpAdvancedQuestions_Subject As Long = 0
    Private wpComplexQuestions_Subject As Long = 0

    Private wpBasicQuestions_Theme As Long = 0
    Private wpIntermediateQuestions_Theme As Long = 0
    Private wpAdvancedQuestions_Theme As Long = 0
    Private wpComplexQuestions_Theme As Long = 0

    Private wpBasicQuestions_Subtheme As Long = 0
    Private wpIntermediateQuestions_Subtheme As Long = 0
    Private wpAdvancedQuestions_Subtheme As Long = 0
    Private wpComplexQuestions_Subtheme As Long = 0

    Private wpBasicQuestions_Reference As Long = 0
    Private wpIntermediateQuestions_Reference As Long = 0
    Private wpAdvancedQuestions_Reference As Long = 0
    Private wpComplexQuestions_Reference As Long = 0

#End Region

#Region "Propiedades"

    Public Property IdSubject() As UInt32
        Get
            Return wpIdSubject
        End Get
        Set(ByVal value As UInt32)
            wpIdSubject = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the caller's array itself, not a copy, because arrays are reference types;
    ''' changing its elements later changes what the next theme load filters on.
    ''' </summary>
    Public Property IdTheme() As UInt32()
        Get
            Return wpIdTheme
        End Get
        Set(ByVal value() As UInt32)
            wpIdTheme = value
        End Set
    End Property

    ''' <summary>
    ''' Stored by reference like IdTheme, so later edits to the caller's array reach the next
    ''' subtheme load.
    ''' </summary>
    Public Property IdSubtheme() As UInt32()
        Get
            Return wpIdSubtheme
        End Get
        Set(ByVal value() As UInt32)
            wpIdSubtheme = value
        End Set
    End Property

    Public Property IdReference() As UInt32
        Get
            Return wpIdReference
        End Get
        Set(ByVal value As UInt32)
            wpIdReference = value
        End Set
    End Property

    ''' <summary>
    ''' Total of the subject as loaded. It can exceed the sum of the four subject level counters
    ''' when a question's ComplexityLevel matches none of the four cases in LevelSelection.
    ''' </summary>
    Public ReadOnly Property SubjectTotalQuestions() As Long
        Get
            Return wpSubjectTotalQuestions
        End Get
    End Property

    Public ReadOnly Property ThemeTotalQuestions() As Long
        Get
            Return wpThemeTotalQuestions
        End Get
    End Property

    Public ReadOnly Property SubthemeTotalQuestions() As Long
        Get
            Return wpSubthemeTotalQuestions
        End Get
    End Property

    Public ReadOnly Property ReferenceTotalQuestion() As Long
        Get
            Return wpReferenceTotalQuestion
        End Get
    End Property

    ''' <summary>
    ''' The sixteen level properties below only read the counters that LevelSelection fills; each
    ''' keeps its last value until its own scope is loaded again or Dispose clears it.
    ''' </summary>
    Public ReadOnly Property BasicQuestions_Subject() As Long
        Get
            Return wpBasicQuestions_Subject
        End Get
    End Property

    Public ReadOnly Property IntermediateQuestions_Subject() As Long
        Get
            Return wpIntermediateQuestions_Subject
        End Get
    End Property

    Public ReadOnly Property AdvancedQuestions_Subject() As Long
        Get
            Return wpAdvancedQuestions_Subject
        End Get
    End Property

    Public ReadOnly Property ComplexQuestions_Subject() As Long
        Get
            Return wpComplexQuestions_Subject
        End Get
    End Property

    Public ReadOnly Property BasicQuestions_Theme() As Long
        Get
            Return wpBasicQuestions_Theme
        End Get
    End Property

    Public ReadOnly Property IntermediateQuestions_Theme() As Long
        Get
            Return wpIntermediateQuestions_Theme
        End Get
    End Property

    Public ReadOnly Property AdvancedQuestions_Theme() As Long
        Get
            Return wpAdvancedQuestions_Theme
        End Get
    End Property

    Public ReadOnly Property ComplexQuestions_Theme() As Long
        Get
            Return wpComplexQuestions_Theme
        End Get
    End Property

    Public ReadOnly Property BasicQuestions_Subtheme() As Long
        Get
            Return wpBasicQuestions_Subtheme
        End Get
    End Property

    Public ReadOnly Property IntermediateQuestions_Subtheme() As Long
        Get
            Return wpIntermediateQuestions_Subtheme
        End Get
    End Property

    Public ReadOnly Property AdvancedQuestions_Subtheme() As Long
        Get
            Return wpAdvancedQuestions_Subtheme
        End Get
    End Property

    Public ReadOnly Property ComplexQuestions_Subtheme() As Long
        Get
            Return wpComplexQuestions_Subtheme
        End Get
    End Property

    Public ReadOnly Property BasicQuestions_Reference() As Long
        Get
            Return wpBasicQuestions_Reference
        End Get
    End Property

    Public ReadOnly Property IntermediateQuestions_Reference() As Long
        Get
            Return wpIntermediateQuestions_Reference
        End Get
    End Property

    Public ReadOnly Property AdvancedQuestions_Reference() As Long
        Get
            Return wpAdvancedQuestions_Reference
        End Get
    End Property

    Public ReadOnly Property ComplexQuestions_Reference() As Long
        Get
            Return wpComplexQuestions_Reference
        End Get
    End Property

#End Region

#Region "Metodos p"

    ''' <summary>
    ''' Nothing is loaded here; every counter starts at 0 and both id arrays at Nothing until a load
    ''' runs.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Clears the subject id, both id arrays and all sixteen level counters. The four totals and
    ''' the reference id keep their values until a later load or assignment replaces them.
    ''' </summary>
    Public Sub Dispose()
        Me.wpIdSubject = 0
        Me.wpIdTheme = Nothing
        Me.wpIdSubtheme = Nothing

        Me.wpBasicQuestions_Subject = 0
        wpIntermediateQuestions_Subject = 0
        wpAdvancedQuestions_Subject = 0
        wpComplexQuestions_Subject = 0

        wpBasicQuestions_Theme = 0
        wpIntermediateQuestions_Theme = 0
        wpAdvancedQuestions_Theme = 0
        wpComplexQuestions_Theme = 0

        wpBasicQuestions_Subtheme = 0
        wpIntermediateQuestions_Subtheme = 0
        wpAdvancedQuestions_Subtheme = 0
        wpComplexQuestions_Subtheme = 0

        wpBasicQuestions_Reference = 0
        wpIntermediateQuestions_Reference = 0
        wpAdvancedQuestions_Reference = 0
        wpComplexQuestions_Reference = 0
    End Sub

#Region "Nuevo Paquete, examen escrito"

    ''' <summary>
    ''' Subject-wide counts from LoadFilterForWrittenExam, with the last argument fixed at False.
    ''' </summary>
    Public Sub Load_StatusSubject2()
        Dim wlSubjectQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilterForWrittenExam(wpIdSubject, 0, 0, False)
            ' The total is stored before LevelSelection runs, so if counting throws, the total is
            ' already new while the level counters may be partly updated.
            wpSubjectTotalQuestions = wlSubjectQuestions.Count
            Me.LevelSelection(wlSubjectQuestions, "Subject")
        Catch ex As Exception
            ' Errors are rethrown with the class and method name before the message, and the
            ' original kept as the inner exception.
            Throw New Exception(Me.GetType.ToString & ".Load_StatusSubject2: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Narrows the subject's written-exam questions to those whose theme id appears anywhere in
    ''' IdTheme.
    ''' </summary>
    Public Sub Load_StatusTheme2()
        Dim wlSubjectQuestions As New clsQuestionsCol
        Dim wlThemeQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilterForWrittenExam(wpIdSubject, 0, 0, False)
            For Each wlQuestion As clsQuestion In wlSubjectQuestions
                ' Every question is checked against every id in the array, so one present twice
                ' adds its questions twice. With IdTheme = {3, 7}, four theme-3 and two theme-7
                ' questions give a total of 6; with {3, 3} the four theme-3 questions give 8.
                For i As Integer = 0 To wpIdTheme.Length - 1
                    If wlQuestion.Theme.Id = wpIdTheme(i) Then
                        wlThemeQuestions.Add(wlQuestion)
                    End If
                Next
            Next
            ' An empty IdTheme array matches nothing, so the total and all four theme counters
            ' become 0.
            wpThemeTotalQuestions = wlThemeQuestions.Count
            Me.LevelSelection(wlThemeQuestions, "Theme")
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & ".Load_StatusTheme2: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same narrowing as Load_StatusTheme2, comparing each question's Subtheme.Id with every id in
    ''' IdSubtheme.
    ''' </summary>
    Public Sub Load_StatusSubtheme2()
        Dim wlSubjectQuestions As New clsQuestionsCol
        Dim wlSubthemeQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilterForWrittenExam(wpIdSubject, 0, 0, False)
            For Each wlQuestion As clsQuestion In wlSubjectQuestions
                ' As with themes, a repeated id in IdSubtheme adds the same question once per
                ' repeat.
                For i As Integer = 0 To wpIdSubtheme.Length - 1
                    If wlQuestion.Subtheme.Id = wpIdSubtheme(i) Then
                        wlSubthemeQuestions.Add(wlQuestion)
                    End If
                Next
            Next
            wpSubthemeTotalQuestions = wlSubthemeQuestions.Count
            Me.LevelSelection(wlSubthemeQuestions, "Subtheme")
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & ".Load_StatusTheme2: " & ex.Message, ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Subject-wide counts from LoadFilter, which receives isExamInteractive unchanged; the default
    ''' False applies when the caller omits it.
    ''' </summary>
    Public Sub Load_StatusSubject(Optional ByVal isExamInteractive As Boolean = False)
        Dim wlSubjectQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilter(wpIdSubject, 0, 0, isExamInteractive)
            wpSubjectTotalQuestions = wlSubjectQuestions.Count
            Me.LevelSelection(wlSubjectQuestions, "Subject")
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & ".Load_StatusSubject: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like Load_StatusTheme2, but the subject's questions come from LoadFilter with the caller's
    ''' isExamInteractive flag, so the two methods can count different sets.
    ''' </summary>
    Public Sub Load_StatusTheme(Optional ByVal isExamInteractive As Boolean = False)
        Dim wlSubjectQuestions As New clsQuestionsCol
        Dim wlThemeQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilter(wpIdSubject, 0, 0, isExamInteractive)
            For Each wlQuestion As clsQuestion In wlSubjectQuestions
                For i As Integer = 0 To wpIdTheme.Length - 1
                    If wlQuestion.Theme.Id = wpIdTheme(i) Then
                        wlThemeQuestions.Add(wlQuestion)
                    End If
                Next
            Next
            wpThemeTotalQuestions = wlThemeQuestions.Count
            Me.LevelSelection(wlThemeQuestions, "Theme")
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & ".Load_StatusTheme: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Subtheme counts over the LoadFilter question set; the array rules of Load_StatusSubtheme2
    ''' apply here too.
    ''' </summary>
    Public Sub Load_StatusSubtheme(Optional ByVal isExamInteractive As Boolean = False)
        Dim wlSubjectQuestions As New clsQuestionsCol
        Dim wlSubthemeQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilter(wpIdSubject, 0, 0, isExamInteractive)
            For Each wlQuestion As clsQuestion In wlSubjectQuestions
                For i As Integer = 0 To wpIdSubtheme.Length - 1
                    If wlQuestion.Subtheme.Id = wpIdSubtheme(i) Then
                        wlSubthemeQuestions.Add(wlQuestion)
                    End If
                Next
            Next
            wpSubthemeTotalQuestions = wlSubthemeQuestions.Count
            Me.LevelSelection(wlSubthemeQuestions, "Subtheme")
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & ".Load_StatusTheme: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the subject's questions whose Reference.Id equals the single IdReference; no array is
    ''' involved, so each question is added at most once.
    ''' </summary>
    Public Sub Load_StatusReference(Optional ByVal isExamInteractive As Boolean = False)
        Dim wlSubjectQuestions As New clsQuestionsCol
        Dim wlReferenceQuestions As New clsQuestionsCol

        Try
            wlSubjectQuestions.LoadFilter(wpIdSubject, 0, 0, isExamInteractive)
            For Each wlQuestion As clsQuestion In wlSubjectQuestions
                If wlQuestion.Reference.Id = wpIdReference Then
                    wlReferenceQuestions.Add(wlQuestion)
                End If
            Next
            ' The field written here is wpReferenceTotalQuestion, singular, read through
            ' ReferenceTotalQuestion.
            wpReferenceTotalQuestion = wlReferenceQuestions.Count
            Me.LevelSelection(wlReferenceQuestions, "Reference")
        Catch ex As Exception
            Throw New Exception(Me.GetType.ToString & ".Load_StatusTheme: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the given questions by ComplexityLevel into the four counters of the scope named by
    ''' prmLoadSeccion. 1 is basic, 2 intermediate, 3 advanced and 4 complex.
    ''' </summary>
    Private Sub LevelSelection(ByVal prmQuestions As clsQuestionsCol, ByVal prmLoadSeccion As String)
        ' The scope's four counters are set to 0 before the loop, so an empty collection still
        ' leaves that scope at zero rather than at its previous figures.
        Select Case prmLoadSeccion
            Case "Subject"
                wpBasicQuestions_Subject = 0 : wpIntermediateQuestions_Subject = 0 : wpAdvancedQuestions_Subject = 0 : wpComplexQuestions_Subject = 0
            Case "Theme"
                wpBasicQuestions_Theme = 0 : wpIntermediateQuestions_Theme = 0 : wpAdvancedQuestions_Theme = 0 : wpComplexQuestions_Theme = 0
            Case "Subtheme"
                wpBasicQuestions_Subtheme = 0 : wpIntermediateQuestions_Subtheme = 0 : wpAdvancedQuestions_Subtheme = 0 : wpComplexQuestions_Subtheme = 0
            Case "Reference"
                wpBasicQuestions_Reference = 0 : wpIntermediateQuestions_Reference = 0 : wpAdvancedQuestions_Reference = 0 : wpComplexQuestions_Reference = 0
        End Select
        ' The scope name is checked again for each question; only the four counters of the named
        ' scope change, and the other scopes keep their figures.
        For Each wlQuestion As clsQuestion In prmQuestions
            ' prmLoadSeccion must be exactly "Subject", "Theme", "Subtheme" or "Reference". Any
            ' other value matches no case, and nothing is counted.
            Select Case prmLoadSeccion
                Case "Subject"
                    ' Questions whose ComplexityLevel is none of the four listed values fall
                    ' through uncounted, so the four counters can sum to less than the total. For
                    ' example, ten questions with three basic, four intermediate and three of
                    ' another level give 3, 4, 0 and 0.
                    Select Case wlQuestion.ComplexityLevel
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Basico
                            wpBasicQuestions_Subject += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Intermedio
                            wpIntermediateQuestions_Subject += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Avanzado
                            wpAdvancedQuestions_Subject += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Complejo
                            wpComplexQuestions_Subject += 1
                    End Select

                Case "Theme"
                    Select Case wlQuestion.ComplexityLevel
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Basico
                            wpBasicQuestions_Theme += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Intermedio
                            wpIntermediateQuestions_Theme += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Avanzado
                            wpAdvancedQuestions_Theme += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Complejo
                            wpComplexQuestions_Theme += 1
                    End Select

                Case "Subtheme"
                    Select Case wlQuestion.ComplexityLevel
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Basico
                            wpBasicQuestions_Subtheme += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Intermedio
                            wpIntermediateQuestions_Subtheme += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Avanzado
                            wpAdvancedQuestions_Subtheme += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Complejo
                            wpComplexQuestions_Subtheme += 1
                    End Select

                Case "Reference"
                    Select Case wlQuestion.ComplexityLevel
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Basico
                            wpBasicQuestions_Reference += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Intermedio
                            wpIntermediateQuestions_Reference += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Avanzado
                            wpAdvancedQuestions_Reference += 1
                        Case clsEnums.wgEnum_QuestionComplexityLevel.Complejo
                            wpComplexQuestions_Reference += 1
                    End Select

            End Select

        Next
    End Sub

#End Region


End Class
