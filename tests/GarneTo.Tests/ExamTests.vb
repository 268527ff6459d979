Imports Xunit

''' <summary>Exam format types, exams, an exam's question rows, results per student and
''' the exam history.</summary>
Public Class ExamTests
    Inherits GarneToTest

    ''' <summary>
    ''' Inserts one exam row straight into tblExam and returns its id; the score goes into Dummy03,
    ''' which clsExam reads back as Result, and a score or apply date left as Nothing is stored as
    ''' DBNull.
    ''' </summary>
    Private Shared Function NewExam(ByVal title As String, Optional ByVal score As Object = Nothing, Optional ByVal idStudent As UInteger = 0,
                                    Optional ByVal idClass As UInteger = 0, Optional ByVal applyDate As Object = Nothing) As UInteger
        ' Every exam gets format type 2, a generation date of 1 March 2026 and OnTheNet set, so
        ' the tests vary only title, score, student, class and apply date.
        Exec("INSERT INTO tblExam ([ExamTitle], [Dummy03], [idStudent], [idClass], [ExamFormatType], [GenerationDate], [ApplyDate], [OnTheNet]) VALUES (?, ?, ?, ?, 2, ?, ?, TRUE)",
             title, If(score, DBNull.Value), idStudent, idClass, New Date(2026, 3, 1), If(applyDate, DBNull.Value))
        ' The highest IdExam is the row just inserted, because each test owns a fresh database and
        ' tests never run in parallel.
        Return CUInt(Scalar("SELECT MAX([IdExam]) AS value FROM tblExam"))
    End Function

    <Fact>
    Public Sub ExamFormatTypesAreListedByName()
        Dim types As New clsExamFormatTypeCol
        types.Load()
        ' The four descriptions must come back in exactly this order.
        Assert.Equal({"Evaluacion", "Educativo", "Guia_Estudio", "Simulacion"}, types.Cast(Of clsExamFormatType).Select(Function(t) t.Description))
    End Sub

    <Fact>
    Public Sub ExamsAreListedWithTheirFields()
        ' Only title, score and student are given, so the apply date stays DBNull and the class
        ' stays 0.
        Dim id = NewExam("Final", score:=8.5, idStudent:=3)

        Dim exams As New clsExamsCol
        exams.Load()
        Dim exam = Assert.Single(exams.Cast(Of clsExam))
        Assert.Equal(id, exam.Id)
        Assert.Equal("Final", exam.ExamTitle)
        Assert.Equal(8.5, exam.Result)
        Assert.Equal(3UI, exam.Student.Id)
        ' The format type 2 written by NewExam reads back as the second listed description,
        ' Educativo.
        Assert.Equal("Educativo", exam.ExamFormatType.Description)
        Assert.True(exam.OnTheNet)
        Assert.Equal(New Date(2026, 3, 1), exam.GenerationDate)
        ' An apply date stored as DBNull loads as 1 January 1900.
        Assert.Equal(New Date(1900, 1, 1), exam.ApplyDate)
    End Sub

    <Fact>
    Public Sub LoadByAndsItsFilters()
        ' Only the quiz passes every filter: the final scores 9.0, above 8.5; the midterm was
        ' applied in April; History final does not contain "algebra".
        NewExam("Algebra final", score:=9.0, applyDate:=New Date(2026, 5, 10))
        NewExam("Algebra quiz", score:=6.0, applyDate:=New Date(2026, 5, 10))
        NewExam("Algebra midterm", score:=7.0, applyDate:=New Date(2026, 4, 1))
        NewExam("History final", score:=8.0, applyDate:=New Date(2026, 5, 10))

        Dim exams As New clsExamsCol
        ' Lowercase "algebra" still matches "Algebra quiz", so the title filter is a
        ' case-insensitive part match.
        exams.ExamTitle = "algebra"
        exams.ApplyDateFROM = New Date(2026, 5, 1)
        exams.ApplyDateTO = New Date(2026, 5, 31)
        exams.ValueResult1 = 5.5
        exams.ValueResult2 = 8.5
        ' Each flag switches one filter on and LoadBy ANDs them, so the quiz, scored 6.0 within
        ' 5.5 to 8.5 and applied on 10 May, is the single row left.
        exams.LoadBy(_ExamTitle:=True, _ApplicationDate:=True, _BetweenResults:=True)
        Assert.Equal("Algebra quiz", Assert.Single(exams.Cast(Of clsExam)).ExamTitle)

        Dim byResult As New clsExamsCol
        ' Result filters by exact score; only History final has 8.0, and every exam has OnTheNet
        ' set, so that filter removes none.
        byResult.Result = 8.0
        byResult.OnTheNet = True
        byResult.LoadBy(_Result:=True, _OnTheNet:=True)
        Assert.Equal("History final", Assert.Single(byResult.Cast(Of clsExam)).ExamTitle)
    End Sub

    <Fact>
    Public Sub ExamQuestionRowsLoadTheirExamAndQuestion()
        Dim idExam = NewExam("Final")
        Dim idQuestion = NewQuestion(1, 1, 2, text:="2 + 2?")
        Exec("INSERT INTO tblAnswer ([idQuestion], [AnswerText]) VALUES (?, '4')", idQuestion)
        Exec("INSERT INTO tblExam_Question ([idExam], [idQuestion], [Weight], [QuestionOrderNumber]) VALUES (?, ?, 50, 1)", idExam, idQuestion)

        Dim rows As New clsExam_QuestionsCol
        rows.IdExam = idExam
        ' LoadQuestion:=True is what fills row.Question, so its text can be asserted.
        rows.Load(LoadQuestion:=True)
        Dim row = Assert.Single(rows.Cast(Of clsExam_Question))
        Assert.Equal("Final", row.Exam.ExamTitle)
        Assert.Equal("2 + 2?", row.Question.QuestionText)
        ' The answer inserted above is the first row of the fresh tblAnswer, so the row's Answer
        ' points at id 1.
        Assert.Equal(1UI, row.Answer.Id)
        Assert.Equal(50.0, row.Weight)
    End Sub

    <Fact>
    Public Sub AnswerAndScoreAreWrittenAndReadBackPairByPair()
        Dim idExam = NewExam("Final")
        Dim first = NewQuestion(1, 1, 1)
        Dim second = NewQuestion(1, 1, 1)
        ' The second is an open question, with no answer rows.
        Exec("INSERT INTO tblAnswer ([idQuestion], [AnswerText]) VALUES (?, 'yes')", first)
        For Each idQuestion In {first, second}
            ' The order number is set to the question id, which gives 1 for the first question and
            ' 2 for the second on the fresh database, as the reads below check.
            Exec("INSERT INTO tblExam_Question ([idExam], [idQuestion], [QuestionOrderNumber]) VALUES (?, ?, ?)", idExam, idQuestion, idQuestion)
        Next
        Dim row As New clsExam_Question
        row.Exam.Id = idExam
        row.Question.Id = second
        row.Weight = 40
        ' The answer holds quotes and an apostrophe inside XML, and the read below shows both
        ' survive the write.
        row.StudentsAnswer = "<answer id=""2"">it's?</answer>"
        row.AnswerScore = 0.5
        ' Update runs under a decimal-comma culture; the 0.5 score and weight 40 must still read
        ' back unchanged.
        WithDecimalComma(AddressOf row.Update)

        Dim reader As New clsExam_Question
        reader.Exam.Id = idExam
        reader.Question.Id = first
        ' Load finds the row by the pair of Exam.Id and Question.Id; the first pair was never
        ' updated, so its answer stays empty.
        reader.Load()
        Assert.Equal(1, reader.QuestionOrderNumber)
        Assert.Equal("", reader.StudentsAnswer)
        ' One reader is reused: changing only Question.Id and loading again fetches the other
        ' pair's row.
        reader.Question.Id = second
        reader.Load()
        Assert.Equal(2, reader.QuestionOrderNumber)
        Assert.Equal("<answer id=""2"">it's?</answer>", reader.StudentsAnswer)
        Assert.Equal(0.5F, reader.AnswerScore)
        Assert.Equal(40.0, reader.Weight)
        ' StudentsAnswer throws on text that is not XML.
        Assert.Throws(Of Exception)(Sub() reader.StudentsAnswer = "not xml")
    End Sub

    <Fact>
    Public Sub AFailedLoadResetsTheObjectAndWrapsTheError()
        Dim question As New clsQuestion
        question.Id = NewQuestion(1, 1, 1, text:="kept?")
        question.Load()
        Assert.Equal("kept?", question.QuestionText)
        ' An empty connection string makes the next Load fail after the first Load has filled the
        ' object.
        clsGeneral.ConnectionString = ""

        Dim failure = Assert.Throws(Of Exception)(Sub() question.Load())
        ' The wrapper's message names the class and method, and the database error is kept as
        ' InnerException.
        Assert.StartsWith("GarneTo.clsQuestion.Load: ", failure.Message)
        Assert.NotNull(failure.InnerException)
        ' After the failure the object is reset: Id back to 0, text empty, and Theme still an
        ' object rather than Nothing.
        Assert.Equal(0UI, question.Id)
        Assert.Equal("", question.QuestionText)
        Assert.NotNull(question.Theme)
    End Sub

    <Fact>
    Public Sub ResultsPerStudentJoinNameAndWeightedAverage()
        Dim student As New clsStudent
        student.Name = "Ana"
        student.FatherSurname = "Lopez"
        student.MotherSurname = " "
        student.Save()
        ' On the fresh database this class is id 1 in school 4, the pair that the exams below and
        ' the school filter rely on.
        Exec("INSERT INTO tblClass ([idSchool], [ClassName]) VALUES (4, 'Group A')")
        Dim idExam = NewExam("Final", idStudent:=1, idClass:=1, applyDate:=New Date(2026, 6, 1))
        ' This second exam has no apply date, so the date filter leaves it out.
        NewExam("Other", idStudent:=1, idClass:=1)
        ' The two rows give weight times score 60 × 1 + 40 × 0.5 = 80, the Average expected below.
        Exec("INSERT INTO tblExam_Question ([idExam], [idQuestion], [Weight], [AnswerScore]) VALUES (?, 1, 60, 1)", idExam)
        Exec("INSERT INTO tblExam_Question ([idExam], [idQuestion], [Weight], [AnswerScore]) VALUES (?, 2, 40, 0.5)", idExam)

        Dim results As New clsExamStudentCol
        results.prmIdSchool = 4
        results.prmApplicationDate = New Date(2026, 6, 1)
        results.LoadBy(_IdSchool:=True, _ApplicationDate:=True)
        Dim result = Assert.Single(results.Cast(Of clsExamStudent))
        Assert.Equal(idExam, result.IdExam)
        ' Only the start is compared, leaving open how the blank mother surname is joined.
        Assert.StartsWith("Ana Lopez", result.StudentName)
        Assert.Equal(80.0, result.Average)
    End Sub

    <Fact>
    Public Sub HistoryExamsAreFilteredByScoreRange()
        For Each score In {4.0, 7.5, 9.0}
            ' idExam is CInt(score), which rounds 7.5 to the even 8, so the rows get ids 4, 8 and
            ' 9.
            Exec("INSERT INTO tblHistoryExam ([idExam], [ExamTitle], [Subject], [StudentControlNumber], [Dummy03]) VALUES (?, 'Final', 'Math', '2041', ?)", CInt(score), score)
        Next

        Dim history As New clsHistoryExamsCol
        ' The range 4.5 to 9 drops 4.0 and keeps 9.0, so its upper end is inclusive.
        history.ValueResult1 = 4.5
        history.ValueResult2 = 9
        WithDecimalComma(Sub() history.LoadBy(_BetweenResults:=True))
        Assert.Equal({7.5, 9.0}, history.Cast(Of clsHistoryExam).Select(Function(e) e.Result))
        Assert.Equal("Math", history(0).Subject)
        Assert.Equal("2041", history(0).StudentControlNumber)

        Dim exact As New clsHistoryExamsCol
        exact.Result = 7.5
        WithDecimalComma(Sub() exact.LoadBy(_Result:=True))
        ' The 7.5 row carries idExam 8 from the rounding above.
        Assert.Equal(8UI, Assert.Single(exact.Cast(Of clsHistoryExam)).idExam)
    End Sub

    <Fact>
    Public Sub HistoryRowsAreSavedUpdatedAndFound()
        Dim question As New clsHistoryExam_Question
        question.idExam = 7
        question.idQuestion = 3
        question.Weight = 25.5
        ' Saved and updated under a decimal-comma culture; the weight 25.5 and score 0.75 are then
        ' matched by value below.
        WithDecimalComma(AddressOf question.Save)
        question.StudentAnswer = "<a>b</a>"
        question.AnswerScore = 0.75
        WithDecimalComma(AddressOf question.UpDate)
        Dim answer As New clsHistoryAnswer
        answer.idExam = 7
        answer.idQuestion = 3
        answer.idAnswer = 11
        answer.AnswerText = "Paris?"
        answer.Save()
        Exec("INSERT INTO tblHistoryQuestion ([idExam], [idQuestion], [QuestionText], [ComplexityLevel]) VALUES (7, 3, 'Capital?', 2)")

        Dim loaded As New clsHistoryExam_Question
        loaded.idExam = 7
        loaded.idQuestion = 3
        loaded.Load()
        Assert.Equal(0.75F, loaded.AnswerScore)
        Assert.Equal("<a>b</a>", loaded.StudentAnswer)
        Dim byScore As New clsHistoryExam_QuestionsCol
        byScore.Weight = 25.5
        byScore.AnswerScore = 0.75
        ' Both filters must match the one row saved above.
        WithDecimalComma(Sub() byScore.LoadBy(Weight:=True, AnswerScore:=True))
        Assert.Equal(1, byScore.Count)
        ' UpDate moves a reading's history row to the ids now set.
        Dim link As New clsHistoryReading_Question
        link.idExam = 7
        link.idReading = 2
        link.idQuestion = 3
        link.Save()
        link.idQuestion = 4
        link.UpDate()
        Assert.Equal(4, CInt(Scalar("SELECT [idQuestion] AS value FROM tblHistoryReading_Question")))
        Dim answers As New clsHistoryAnswersCol
        answers.idExam = 7
        ' CorrectAnswer was never set on the saved answer, yet a False filter finds it.
        answers.CorrectAnswer = False
        answers.LoadBy(idExam:=True, CorrectAnswer:=True)
        Assert.Equal("Paris?", Assert.Single(answers.Cast(Of clsHistoryAnswer)).AnswerText)
        Dim questions As New clsHistoryQuestionsCol
        questions.idExam = 7
        questions.LoadBy(idExam:=True)
        Assert.Equal("Capital?", Assert.Single(questions.Cast(Of clsHistoryQuestion)).QuestionText)
    End Sub

End Class
