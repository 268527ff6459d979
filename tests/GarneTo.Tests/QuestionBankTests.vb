Imports System.Collections.Specialized
Imports Xunit

''' <summary>Searching the question bank, counting it, planning an exam's difficulty mix
''' and ordering the questions for presentation.</summary>
Public Class QuestionBankTests
    Inherits GarneToTest

    ''' <summary>
    ''' Ids of the fixture built in the constructor, made anew for each test.
    ''' </summary>
    Private ReadOnly idSubject As UInteger
    Private ReadOnly idTheme As UInteger
    Private ReadOnly idEquations As UInteger
    Private ReadOnly idGraphs As UInteger

    ''' <summary>One subject, theme Algebra with sub-themes Equations and Graphs, theme Geometry.</summary>
    Public Sub New()
        ' Subject, theme and two subthemes are saved through the library; tests that need Geometry
        ' or other themes add them.
        idSubject = NewSubject("Mathematics")
        idTheme = NewTheme(idSubject, "Algebra")
        idEquations = NewSubtheme(idTheme, "Equations")
        idGraphs = NewSubtheme(idTheme, "Graphs")
    End Sub

    ''' <summary>
    ''' Sorted ids, so assertions do not depend on the order a load returns rows in.
    ''' </summary>
    Private Shared Function Ids(ByVal questions As clsQuestionsCol) As UInteger()
        Return questions.Cast(Of clsQuestion).Select(Function(q) q.Id).OrderBy(Function(id) id).ToArray()
    End Function

    <Fact>
    Public Sub LoadFilterNarrowsFromSubjectToThemeToSubtheme()
        Dim inEquations = NewQuestion(idTheme, idEquations, 1)
        Dim inGraphs = NewQuestion(idTheme, idGraphs, 1)
        ' The Geometry question carries subtheme 0.
        Dim inGeometry = NewQuestion(NewTheme(idSubject, "Geometry"), 0, 1)
        ' A question under another subject, which every filter on Mathematics must leave out.
        NewQuestion(NewTheme(NewSubject("Art"), "Painting"), 0, 1)
        Dim inMatrices = NewQuestion(idTheme, NewSubtheme(idTheme, "Matrices"), 1)

        Dim bySubject As New clsQuestionsCol
        ' Empty theme and subtheme texts take every question of the subject.
        bySubject.LoadFilter(idSubject, "", "")
        Assert.Equal({inEquations, inGraphs, inGeometry, inMatrices}, Ids(bySubject))
        Dim byTheme As New clsQuestionsCol
        ' A theme id with subtheme "0" takes every subtheme of the theme, Matrices included, but
        ' not Geometry.
        byTheme.LoadFilter(idSubject, idTheme.ToString, "0")
        Assert.Equal({inEquations, inGraphs, inMatrices}, Ids(byTheme))
        Dim bySubtheme As New clsQuestionsCol
        ' Subthemes are passed as a parenthesised, comma-separated list; Matrices is not in it, so
        ' its question drops out.
        bySubtheme.LoadFilter(idSubject, idTheme.ToString, "(" & idEquations & ", " & idGraphs & ")")
        Assert.Equal({inEquations, inGraphs}, Ids(bySubtheme))
        Assert.Equal(idGraphs, bySubtheme.Cast(Of clsQuestion).Single(Function(q) q.Id = inGraphs).Subtheme.Id)
    End Sub

    <Fact>
    Public Sub LoadFilterLeavesOutRetiredReadingAndNonInteractiveQuestions()
        ' Format type 12 survives the interactive filter and format type 6 does not; both pass the
        ' plain filter.
        Dim kept = NewQuestion(idTheme, idEquations, 1, formatType:=12)
        Dim essay = NewQuestion(idTheme, idEquations, 1, formatType:=6)
        Dim retired = NewQuestion(idTheme, idEquations, 1)
        Dim ofReading = NewQuestion(idTheme, idEquations, 1)
        ' A retired question and one linked to a reading are both dropped by LoadFilter.
        Exec("UPDATE tblQuestion SET [OutOfUse] = TRUE WHERE [idQuestion] = ?", retired)
        Exec("INSERT INTO tblReading_Question ([idReading], [idQuestion]) VALUES (1, ?)", ofReading)

        Dim all As New clsQuestionsCol
        all.LoadFilter(idSubject, idTheme.ToString, "0")
        Assert.Equal({kept, essay}, Ids(all))
        Dim interactive As New clsQuestionsCol
        interactive.LoadFilter(idSubject, idTheme.ToString, "0", onlyInteractive:=True)
        Assert.Equal({kept}, Ids(interactive))
    End Sub

    <Fact>
    Public Sub WrittenExamKeepsAnImageQuestionOnlyWithAnImageFile()
        Dim plain = NewQuestion(idTheme, idEquations, 1)
        ' An image question is kept only when its media ends in an image extension: ".PNG" passes
        ' in upper case, while ".txt" and a name without extension are dropped.
        Dim withImage = NewQuestion(idTheme, idEquations, 1, includesImage:=True, media:="graphs/parabola.PNG")
        NewQuestion(idTheme, idEquations, 1, includesImage:=True, media:="graphs/parabola.txt")
        NewQuestion(idTheme, idEquations, 1, includesImage:=True, media:="no-extension")

        Dim questions As New clsQuestionsCol
        ' The plain question without an image is kept as well.
        questions.LoadFilterForWrittenExam(idSubject, "0", idEquations.ToString)
        Assert.Equal({plain, withImage}, Ids(questions))
    End Sub

    <Fact>
    Public Sub QuestionsOfAnExamLoadRetiredOnesToo()
        Dim question = NewQuestion(idTheme, idEquations, 3, text:="Solve x")
        Exec("UPDATE tblQuestion SET [OutOfUse] = TRUE WHERE [idQuestion] = ?", question)
        ' The exam is id 1 on the fresh database, the id passed to LoadExamQuestions.
        Exec("INSERT INTO tblExam ([ExamTitle]) VALUES ('Final')")
        Exec("INSERT INTO tblExam_Question ([idExam], [idQuestion], [QuestionOrderNumber]) VALUES (1, ?, 1)", question)

        Dim questions As New clsQuestionsCol
        ' Unlike LoadFilter, this load keeps the retired question because it belongs to the exam.
        questions.LoadExamQuestions(1)
        Dim loaded = Assert.Single(questions.Cast(Of clsQuestion))
        Assert.Equal("Solve x", loaded.QuestionText)
        ' Complexity level 3 reads back as Avanzado.
        Assert.Equal(clsEnums.wgEnum_QuestionComplexityLevel.Avanzado, loaded.ComplexityLevel)
    End Sub

    <Fact>
    Public Sub StatusBarCountsAThemeAndASubtheme()
        ' Algebra gets levels 1, 1, 2, 4 in Equations and 2 in Graphs; Geometry gets one level 3
        ' question.
        For Each level In {1, 1, 2, 4}
            NewQuestion(idTheme, idEquations, level)
        Next
        NewQuestion(idTheme, idGraphs, 2)
        NewQuestion(NewTheme(idSubject, "Geometry"), 0, 3)

        Dim status As New clsStatusBar
        status.IdSubject = idSubject
        status.IdTheme = {idTheme}
        status.Load_StatusTheme()
        ' Counting twice still gives 5, so each refresh starts from zero.
        status.Load_StatusTheme()   ' a refresh counts afresh
        Assert.Equal(5, status.ThemeTotalQuestions)
        ' Per level: two of level 1, two of level 2 (one in each subtheme), none of level 3, one
        ' of level 4.
        Assert.Equal({2L, 2L, 0L, 1L}, {status.BasicQuestions_Theme, status.IntermediateQuestions_Theme, status.AdvancedQuestions_Theme, status.ComplexQuestions_Theme})
        status.IdSubtheme = {idGraphs}
        ' Graphs alone holds the single level 2 question.
        status.Load_StatusSubtheme()
        Assert.Equal(1, status.SubthemeTotalQuestions)
        Assert.Equal({0L, 1L, 0L, 0L}, {status.BasicQuestions_Subtheme, status.IntermediateQuestions_Subtheme, status.AdvancedQuestions_Subtheme, status.ComplexQuestions_Subtheme})
        ' The subject count adds Geometry's level 3 question: 6 in all, 1 advanced.
        status.Load_StatusSubject2()
        Assert.Equal(6, status.SubjectTotalQuestions)
        Assert.Equal(1, status.AdvancedQuestions_Subject)
    End Sub

    ''' <summary>
    ''' Builds an interactive plan for the Algebra theme; verify fills the counts and Results that
    ''' the assertions read.
    ''' </summary>
    Private Function Plan(ByVal count As UInteger) As clsSlidersControl
        Dim sliders As New clsSlidersControl
        sliders.IdSubject = idSubject
        sliders.IdTheme = {idTheme}
        sliders.ExamType = "Interactive"
        sliders.CountQuestions = count
        sliders.verify()
        Return sliders
    End Function

    <Fact>
    Public Sub CustomizedPlanTakesTheSharesStoredForTheLanguage()
        ' Bank: five of level 1, three of level 2, two of level 3, two of level 4.
        For Each level In {1, 1, 1, 1, 1, 2, 2, 2, 3, 3, 4, 4}
            NewQuestion(idTheme, idEquations, level)
        Next
        ' Share rows per language: row 1 asks for 90% basic, row 2 for 50, 20, 20 and 10 percent.
        Exec("INSERT INTO tblGeneralParameters VALUES (1, 0.9, 0.1, 0, 0)")
        Exec("INSERT INTO tblGeneralParameters VALUES (2, 0.5, 0.2, 0.2, 0.1)")

        Dim sliders = Plan(10)
        ' Language 2 on 10 questions needs 5, 2, 2, 1, within the bank's 5, 3, 2, 2, so the plan
        ' is accepted and the sliders show the shares as percentages.
        Assert.True(sliders.verifyCustomized(2UI))
        Assert.Equal({5, 2, 2, 1}, {sliders.NeedBasicQuestions, sliders.NeedIntermediateQuestions, sliders.NeedAdvancedQuestions, sliders.NeedComplexQuestions})
        Assert.Equal({50, 20, 20, 10}, {sliders.ValueBasicSlider, sliders.ValueIntermediateSlider, sliders.ValueAdvancedSlider, sliders.ValueComplexSlider})

        Dim tooManyBasic = Plan(10)
        ' Language 1 asks 90% of 10 = 9 basic questions but the bank has 5, so it fails with a
        ' basic shortfall of 4; Results stays 0 because 12 questions cover the 10.
        Assert.False(tooManyBasic.verifyCustomized(1UI))
        Assert.Equal(4, tooManyBasic.DifBasicQuestions)
        Assert.Equal(0, tooManyBasic.Results)
    End Sub

    <Fact>
    Public Sub BestOptionMovesTheShortfallToLevelsWithRoom()
        ' Bank: two of level 1, three each of levels 2 and 3, two of level 4.
        For Each level In {1, 1, 2, 2, 2, 3, 3, 3, 4, 4}
            NewQuestion(idTheme, idEquations, level)
        Next
        Exec("INSERT INTO tblGeneralParameters VALUES (1, 0.7, 0.1, 0.1, 0.1)")
        Dim sliders = Plan(8)
        sliders.verifyCustomized(1UI)

        ' 70% of 8 asks far more than the two basic questions, and the best option ends at 2, 3,
        ' 2, 1, still 8 in all; the basic slider shows 2 of 8 as 25.
        Assert.True(sliders.verifyBestOption(1UI))
        Assert.Equal({2, 3, 2, 1}, {sliders.NeedBasicQuestions, sliders.NeedIntermediateQuestions, sliders.NeedAdvancedQuestions, sliders.NeedComplexQuestions})
        Assert.Equal(25, sliders.ValueBasicSlider)
    End Sub

    <Fact>
    Public Sub ResultsTellASmallBankFromALevelThatCannotSupply()
        ' Bank: three basic, one intermediate, no advanced or complex.
        For Each level In {1, 1, 1, 2}
            NewQuestion(idTheme, idEquations, level)
        Next
        Dim small = Plan(6)
        ' Asking for 6 from a bank of 4 gives Results 1, with HasQuestions reporting the 4.
        Assert.Equal(1, small.Results)
        Assert.Equal(4UI, small.HasQuestions)

        Dim sliders = Plan(4)
        Assert.Equal(0, sliders.Results)
        sliders.ValueBasicSlider = 50
        sliders.ValueIntermediateSlider = 25
        sliders.ValueAdvancedSlider = 25
        sliders.ValueComplexSlider = 25
        ' Moving the basic slider sets intermediate to 0; 25% advanced of 4 is one question the
        ' bank lacks, hence Results 2 and an advanced shortfall of 1.
        sliders.gameSlidersControls("BasicSlider", 1UI)
        Assert.Equal(0, sliders.ValueIntermediateSlider)
        Assert.Equal(2, sliders.Results)
        Assert.Equal(1, sliders.DifAdvancedQuestions)

        sliders.ValueIntermediateSlider = 25
        sliders.ValueAdvancedSlider = 0
        sliders.ValueComplexSlider = 0
        ' With intermediate 25 and the others 0, moving the complex slider leaves basic at 75, so
        ' 3 basic and 1 intermediate are needed, both available, and Results returns to 0.
        sliders.gameSlidersControls("ComplexSlider", 1UI)
        Assert.Equal(75, sliders.ValueBasicSlider)
        Assert.Equal(0, sliders.Results)
        Assert.Equal({3, 1}, {sliders.NeedBasicQuestions, sliders.NeedIntermediateQuestions})
    End Sub

    ''' <summary>
    ''' Orders questions that carry only a format type and returns the types in their new order; an
    ''' order object can be passed in to test reuse.
    ''' </summary>
    Private Shared Function Ordered(ByVal formatTypes As Integer(), ByVal sectionOrder As String(), ByVal random As Boolean,
                                    Optional ByVal order As clsQuestionOrderForExam = Nothing) As Integer()
        Dim questions As New clsQuestionsCol
        For Each formatType In formatTypes
            Dim question As New clsQuestion
            question.QuestionFormatType = formatType
            questions.Add(question)
        Next
        order = If(order, New clsQuestionOrderForExam)
        order.QuestionsCol = questions
        ' The section list is cleared first, since a reused object still holds the previous call's
        ' list.
        order.SectionOrder.Clear()
        order.SectionOrder.AddRange(sectionOrder)
        order.SectionRandomOrder = random
        order.OrderQuestion()
        Return order.QuestionsCol.Cast(Of clsQuestion).Select(Function(q) CInt(q.QuestionFormatType)).ToArray()
    End Function

    <Fact>
    Public Sub QuestionsAreGroupedInTheSectionOrder()
        Dim sections = {"5", "3", "1", "2", "4", "6", "7", "8", "9", "10", "11", "12"}
        ' With sections starting 5, 3, 1, questions of types 3, 1, 5, 3 come out as 5, 3, 3, 1.
        Assert.Equal({5, 3, 3, 1}, Ordered({3, 1, 5, 3}, sections, False))

        ' One object reused: a random order leaves nothing behind for the next default one.
        Dim reused As New clsQuestionOrderForExam
        Dim everyType = Enumerable.Range(1, 12).ToArray()
        For i = 1 To 3
            Ordered(everyType, sections, True, reused)
            ' After each random run, a default run on the same object must follow the section list
            ' exactly.
            Assert.Equal(sections.Select(Function(s) CInt(s)), Ordered(everyType, sections, False, reused))
        Next
    End Sub

    <Fact>
    Public Sub RandomOrderKeepsSectionsWholeAndAShortSectionListChangesNothing()
        ' An empty section list with random order still keeps every question.
        Dim random = Ordered({3, 1, 5, 3, 1}, {}, True)
        Assert.Equal({1, 1, 3, 3, 5}, random.OrderBy(Function(t) t))
        ' The count of type changes between neighbours, plus one, is 3, one run per type, so each
        ' section stays together.
        Assert.Equal(3, random.Zip(random.Skip(1)).Count(Function(p) p.First <> p.Second) + 1)

        ' A list of three sections leaves the questions in their given order.
        Assert.Equal({3, 1, 5}, Ordered({3, 1, 5}, {"1", "3", "5"}, False))
    End Sub

End Class
