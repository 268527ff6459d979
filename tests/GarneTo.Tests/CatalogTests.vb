Imports System.IO
Imports Xunit

''' <summary>Opening the database, and the catalogue of subjects, themes, sub-themes,
''' references, answers and readings.</summary>
Public Class CatalogTests
    Inherits GarneToTest

    <Fact>
    Public Sub InicializeFindsTheDatabaseInTheFolder()
        ' Inicialize builds this string from Folder and exams.accdb, with the provider, the full
        ' data source path and a password clause.
        Assert.Equal("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path.Combine(Folder, "exams.accdb") & ";Jet OLEDB:Database Password= YOUR_DATABASE_PASSWORD;",
                     clsGeneral.ConnectionString)

        ' A folder given with its separator keeps it single; a file that is not there leaves no connection.
        clsGeneral.DataBasePath = Folder & Path.DirectorySeparatorChar
        clsGeneral.DataBaseName = "missing.accdb"
        ' Rebuilds the connection string from DataBasePath and DataBaseName. The named file does
        ' not exist, so the string is left empty.
        clsGeneral.Inicialize()
        ' The path is not trimmed, so the file path is joined with a single separator.
        Assert.Equal(Folder & Path.DirectorySeparatorChar, clsGeneral.DataBasePath)
        Assert.Equal("", clsGeneral.ConnectionString)
    End Sub

    <Fact>
    Public Sub SubjectIsSavedLoadedAndListed()
        Dim saved As New clsSubject
        saved.SubjectName = "Physics"
        saved.ProportionBasicQuestions = 0.25
        saved.WaitTimeComplexQuestion = 90
        ' Save returns the new row's id, which the Load below uses.
        Dim id = saved.Save()

        Dim subject As New clsSubject
        subject.Id = id
        subject.Load()
        Assert.Equal("Physics", subject.SubjectName)
        ' ProportionBasicQuestions is a Single, so the saved 0.25 is compared as 0.25F.
        Assert.Equal(0.25F, subject.ProportionBasicQuestions)
        Assert.Equal(90, subject.WaitTimeComplexQuestion)
        Dim subjects As New clsSubjectsCol
        subjects.Load()
        Assert.Equal(id, Assert.Single(subjects.Cast(Of clsSubject)).Id)
    End Sub

    <Fact>
    Public Sub RetiringASubjectRetiresItsThemesAndSubthemes()
        Dim idSubject = NewSubject("History")
        Dim idTheme = NewTheme(idSubject, "Rome")
        Dim idSubtheme = NewSubtheme(idTheme, "Empire")
        Dim other = NewTheme(NewSubject("Art"), "Painting")
        Dim subject As New clsSubject
        subject.Id = idSubject
        ' Delete retires the subject rather than removing it. Theme and subtheme Load still read
        ' their rows, now flagged OutOfUse.
        subject.Delete()

        Dim theme As New clsTheme
        theme.Id = idTheme
        theme.Load()
        Dim subtheme As New clsSubtheme
        subtheme.Id = idSubtheme
        subtheme.Load()
        Dim untouched As New clsTheme
        untouched.Id = other
        untouched.Load()
        Assert.True(theme.OutOfUse)
        Assert.True(subtheme.OutOfUse)
        ' A theme of another subject keeps its flag clear.
        Assert.False(untouched.OutOfUse)
        Dim subjects As New clsSubjectsCol
        subjects.Load()
        ' The subjects list leaves out the retired subject, so only Art remains.
        Assert.Equal("Art", Assert.Single(subjects.Cast(Of clsSubject)).SubjectName)
    End Sub

    <Fact>
    Public Sub ThemeIsSavedUpdatedAndListedBySubject()
        Dim idSubject = NewSubject("Biology")
        Dim id = NewTheme(idSubject, "Cells")
        NewTheme(NewSubject("Chemistry"), "Atoms")
        Dim theme As New clsTheme
        theme.Id = id
        theme.Load()
        ' The new name contains an apostrophe, which Update and LoadBy must store and match as
        ' written.
        theme.ThemeName = "What's a cell?"
        theme.Update()

        Dim themes As New clsThemesCol
        ' Load_WhereID filters by subject id and also fills the theme's Subject.Id.
        themes.Load_WhereID(idSubject)
        Dim listed = Assert.Single(themes.Cast(Of clsTheme))
        Assert.Equal("What's a cell?", listed.ThemeName)
        Assert.Equal(idSubject, listed.Subject.Id)
        Dim byName As New clsTheme
        byName.LoadBy("What's a cell?")
        Assert.Equal(id, byName.Id)
    End Sub

    <Fact>
    Public Sub RetiringAThemeRetiresItsSubthemesAndUpdateBringsItBack()
        Dim idTheme = NewTheme(NewSubject("Geography"), "Rivers")
        Dim idSubtheme = NewSubtheme(idTheme, "Deltas")
        Dim theme As New clsTheme
        theme.Id = idTheme
        ' Deleting the theme also retires its subthemes.
        theme.Delete()
        Dim subtheme As New clsSubtheme
        subtheme.Id = idSubtheme
        subtheme.Load()
        Assert.True(subtheme.OutOfUse)

        theme.Load()
        Assert.True(theme.OutOfUse)
        theme.OutOfUse = False
        ' Update writes OutOfUse back, so clearing the flag and updating returns the theme to use.
        theme.Update()
        theme.Load()
        Assert.False(theme.OutOfUse)
    End Sub

    <Fact>
    Public Sub SubthemeIsSavedAndFoundByNameWithinItsTheme()
        Dim idTheme = NewTheme(NewSubject("Music"), "Harmony")
        Dim otherTheme = NewTheme(NewSubject("Dance"), "Rhythm")
        NewSubtheme(otherTheme, "Chords")
        Dim id = NewSubtheme(idTheme, "Chords")

        Dim subtheme As New clsSubtheme
        ' "chords" in lower case still finds "Chords". The theme id picks this subtheme over the
        ' same-named one under the other theme.
        subtheme.LoadBy("chords", idTheme)
        Assert.Equal(id, subtheme.Id)
        Dim subthemes As New clsSubthemesCol
        subthemes.Load_WhereID(idTheme)
        Assert.Equal(id, Assert.Single(subthemes.Cast(Of clsSubtheme)).Id)
    End Sub

    <Fact>
    Public Sub ReferenceTypeIsSavedRenamedAndListed()
        Dim saved As New clsReferenceType
        saved.ReferenceTypeName = "Book"
        Dim id = saved.Save()
        Dim type As New clsReferenceType
        type.Id = id
        type.Load()
        type.ReferenceTypeName = "Textbook"
        type.Update()

        Dim types As New clsReferenceTypesCol
        types.Load()
        ' The collection shows the renamed value, so Update changed the row in place and added
        ' none.
        Assert.Equal("Textbook", Assert.Single(types.Cast(Of clsReferenceType)).ReferenceTypeName)
    End Sub

    <Fact>
    Public Sub RetiringAReferenceTypeRetiresItsReferences()
        Dim type As New clsReferenceType
        type.ReferenceTypeName = "Journal"
        type.Id = type.Save()
        Dim reference As New clsReference
        reference.ReferenceTitle = "Nature"
        reference.ReferenceType.Id = type.Id
        reference.Id = reference.Save()
        ' Retiring the type also retires each reference of that type, and the types list then
        ' omits it.
        type.Delete()

        reference.Load()
        Assert.True(reference.OutOfUse)
        Dim types As New clsReferenceTypesCol
        types.Load()
        Assert.Equal(0, types.Count)
    End Sub

    <Fact>
    Public Sub ReferenceIsSavedAndFoundByTitleAndType()
        Dim type As New clsReferenceType
        type.ReferenceTypeName = "Book"
        type.Id = type.Save()
        Dim saved As New clsReference
        saved.ReferenceType.Id = type.Id
        saved.ReferenceTitle = "Calculus"
        saved.Author = "Spivak"
        saved.PublisherDate = "1967"
        Dim id = saved.Save()

        Dim reference As New clsReference
        reference.LoadBy("Calculus", type.Id)
        Assert.Equal(id, reference.Id)
        Assert.Equal("Spivak", reference.Author)
        Dim references As New clsReferencesCol
        references.Load()
        ' The collection Load fills each reference's ReferenceType name as well as its id.
        Assert.Equal("Book", Assert.Single(references.Cast(Of clsReference)).ReferenceType.ReferenceTypeName)
    End Sub

    <Fact>
    Public Sub LoadByJoinsItsFlagsAndBindsTextWithQuotesAndQuestionMarks()
        Dim type As New clsReferenceType
        type.ReferenceTypeName = "Article"
        type.Id = type.Save()
        ' The author and title contain quotes and question marks, which LoadBy must bind as text
        ' rather than as placeholders.
        For Each author In {"O'Neil?", "Smith"}
            Dim reference As New clsReference
            reference.ReferenceType.Id = type.Id
            reference.ReferenceTitle = "Why 'now'?"
            reference.Author = author
            reference.Publisher = "Press"
            reference.Save()
        Next

        Dim references As New clsReferencesCol
        references.IdReferenceType = type.Id
        references.Author = "O'Neil?"
        references.Publisher = "Press"
        ' The three filters are combined with AND, so only the O'Neil? row matches.
        references.LoadBy(prmIdReferenceType:=True, prmAuthor:=True, prmPublisher:=True)
        Assert.Equal("O'Neil?", Assert.Single(references.Cast(Of clsReference)).Author)

        Dim byTitle As New clsReferencesCol
        byTitle.ReferenceTitle = "Why 'now'?"
        byTitle.LoadBy(prmReferenceTitle:=True)
        ' Filtering on the title alone returns both references.
        Assert.Equal(2, byTitle.Count)

        ' No question cites these references; one is retired.
        Dim retired As New clsReference
        retired.ReferenceType.Id = type.Id
        retired.ReferenceTitle = "Old"
        retired.Id = retired.Save()
        retired.Delete()
        ' With the OutOfUse flag on, LoadBy returns only retired references when the value is True
        ' and only active ones when it is False.
        For Each outOfUse In {False, True}
            Dim byFlag As New clsReferencesCol
            byFlag.OutOfUse = outOfUse
            byFlag.LoadBy(prmOutOfUse:=True)
            Assert.Equal(If(outOfUse, {"Old"}, {"Why 'now'?", "Why 'now'?"}),
                         byFlag.Cast(Of clsReference).Select(Function(r) r.ReferenceTitle).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub AnswersAreSavedAndListedForTheirQuestion()
        Dim idQuestion = NewQuestion(0, 0, 1)
        For Each answerText In {"x + 1", "x - 1"}
            Dim answer As New clsAnswer
            answer.Question.Id = idQuestion
            answer.AnswerText = answerText
            answer.CorrectAnswer = (answerText = "x + 1")
            answer.Save()
        Next

        Dim answers As New clsAnswersCol
        answers.LoadForIdQuestion(idQuestion, "idQuestion")
        ' Answers come back in the order they were saved, each with its CorrectAnswer flag.
        Assert.Equal({"x + 1", "x - 1"}, answers.Cast(Of clsAnswer).Select(Function(a) a.AnswerText))
        Assert.Equal({True, False}, answers.Cast(Of clsAnswer).Select(Function(a) a.CorrectAnswer))
    End Sub

    <Fact>
    Public Sub RetiredAnswersLeaveTheQuestionsList()
        Dim idQuestion = NewQuestion(0, 0, 1)
        Dim answer As New clsAnswer
        answer.Question.Id = idQuestion
        answer.AnswerText = "¬yes°"
        answer.Save()
        ' The lookup text " yes " differs from the stored "¬yes°" only around the word, and the
        ' row is still found.
        answer.LoadBy(" yes ", idQuestion)
        Assert.NotEqual(0UI, answer.Id)
        ' Delete retires the answer, and LoadForIdQuestion then leaves it out.
        answer.Delete()

        Dim answers As New clsAnswersCol
        answers.LoadForIdQuestion(idQuestion, "Sequence")
        Assert.Equal(0, answers.Count)
    End Sub

    <Fact>
    Public Sub ReadingIsSavedLinkedAndCounted()
        Dim reading As New clsReading
        reading.Reading = "Once upon a time"
        ' SaveReturnMax returns the id of the reading just saved. SaveReading_Question links that
        ' reading to whatever IdQuestion holds.
        Dim id = reading.SaveReturnMax()
        For Each idQuestion In {NewQuestion(0, 0, 1), NewQuestion(0, 0, 2)}
            reading.IdQuestion = idQuestion
            reading.SaveReading_Question()
        Next

        Dim forQuestion As New clsReadingCol
        forQuestion.LoadForIdQuestion(2)
        Assert.Equal(id, Assert.Single(forQuestion.Cast(Of clsReading)).Id)
        Dim counted As New clsReadingCol
        counted.LoadReadingCountQuestions()
        ' LoadReadingCountQuestions carries the number of linked questions in IdQuestion: two
        ' links give 2.
        Assert.Equal(2UI, Assert.Single(counted.Cast(Of clsReading)).IdQuestion)

        ' Update moves a loaded link to another question; the list lookup matches question ids.
        Dim link As New clsReading_Question
        link.Reading.Id = id
        link.Question.Id = 1
        ' Load finds the link by its reading id and question id together.
        link.Load()
        link.Question.Id = NewQuestion(0, 0, 3)
        link.Update()
        Dim links As New clsReading_QuestionCol
        ' Question 1's link has moved to the new question, so only that id matches from the list.
        links.LoadByidQuestionList(New ArrayList From {"1", link.Question.Id.ToString})
        Assert.Equal(link.Question.Id, Assert.Single(links.Cast(Of clsReading_Question)).Question.Id)
        links.LoadByidQuestionList(New ArrayList)
        ' After the call with an empty list, the collection still holds one item.
        Assert.Equal(1, links.Count)
    End Sub

    <Fact>
    Public Sub LinksAreDeletedByReadingOrByQuestion()
        Dim reading As New clsReading
        reading.Reading = "Passage"
        reading.Id = reading.SaveReturnMax()
        For Each idQuestion In {NewQuestion(0, 0, 1), NewQuestion(0, 0, 1)}
            reading.IdQuestion = idQuestion
            reading.SaveReading_Question()
        Next

        Dim link As New clsReading_Question
        link.Question.Id = 1
        ' With Question:=True, every link of question 1 is removed whatever its reading.
        link.DeleteBy(Question:=True)
        Dim links As New clsReading_QuestionCol
        links.Load()
        Assert.Equal(2UI, Assert.Single(links.Cast(Of clsReading_Question)).Question.Id)
        link.Reading.Id = reading.Id
        ' With no flag set, the reading's remaining link to question 2 survives. The count stays
        ' at 1.
        link.DeleteBy()
        ' The collection is cleared before each Load, so the count reflects only the rows read.
        links.Clear()
        links.Load()
        Assert.Equal(1, links.Count)
        ' With Reading:=True, every link of the reading is removed.
        link.DeleteBy(Reading:=True)
        links.Clear()
        links.Load()
        Assert.Equal(0, links.Count)
    End Sub

    <Fact>
    Public Sub AFailedOpenIsReportedAsItsOwnError()
        ' An empty connection string makes each call below fail when it opens its connection.
        clsGeneral.ConnectionString = ""
        Dim theme As New clsTheme
        Dim calls As Action() = {Sub() theme.LoadBy("Algebra"), AddressOf theme.Delete,
                                 Sub() Call New clsReferenceTypesCol().LoadBy("Book"), Sub() Call New clsSchool().Save()}
        For Each failing In calls
            ' Assert.Throws requires the exact type Exception. Any wrapped cause must not be a
            ' NullReferenceException.
            Dim failure = Assert.Throws(Of Exception)(failing)
            Assert.IsNotType(Of NullReferenceException)(failure.InnerException)
        Next
    End Sub

End Class
