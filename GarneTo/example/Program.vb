Imports System.Data.OleDb
Imports System.IO
Imports GarneTo

' A caller's use of GarneTo: point clsGeneral at a database made from the schema, create a subject,
' a theme and a subtheme, put questions in, list them, count them per level and plan an exam.
Module Program

    Sub Main(ByVal args As String())
        ' The folder is kept apart from the file name because clsGeneral takes them as two
        ' separate settings below.
        Dim lpCarpeta As String = If(args.Length > 0, args(0), Path.GetTempPath())
        Dim lpArchivo As String = Path.Combine(lpCarpeta, "garneto-example.accdb")
        File.Delete(lpArchivo)
        File.Create(lpArchivo).Dispose()
        Using lpConexion As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & lpArchivo & ";")
            lpConexion.Open()
            Using lpComando As New OleDbCommand(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")), lpConexion)
                lpComando.ExecuteNonQuery()
            End Using
        End Using

        ' Path and name are set, and Inicialize is called, before any object below is used, since
        ' the code further on reads clsGeneral.ConnectionString.
        clsGeneral.DataBasePath = lpCarpeta
        clsGeneral.DataBaseName = "garneto-example.accdb"
        clsGeneral.Inicialize()

        Dim lpSubject As New clsSubject
        lpSubject.SubjectName = "Mathematics"
        ' The four shares add up to 1.0 (0.4 + 0.3 + 0.2 + 0.1); they are copied into the exam
        ' plan further down.
        lpSubject.ProportionBasicQuestions = 0.4
        lpSubject.ProportionIntermediateQuestions = 0.3
        lpSubject.ProportionAdvancedQuestions = 0.2
        lpSubject.ProportionComplexQuestions = 0.1
        ' The id returned by Save is kept on the object because the theme needs it, so subject,
        ' theme and subtheme must be saved in this order.
        lpSubject.Id = lpSubject.Save()
        Dim lpTheme As New clsTheme
        lpTheme.ThemeName = "Algebra"
        lpTheme.Subject.Id = lpSubject.Id
        lpTheme.Id = lpTheme.Save()
        Dim lpSubtheme As New clsSubtheme
        lpSubtheme.SubthemeName = "Equations"
        lpSubtheme.Theme.Id = lpTheme.Id
        lpSubtheme.Id = lpSubtheme.Save()

        ' GarneTo has no writer for questions: two per level, as the question editor would store them.
        Using lpConexion As New OleDbConnection(clsGeneral.ConnectionString)
            lpConexion.Open()
            For lpNivel As Integer = 1 To 4
                For lpCiclo As Integer = 1 To 2
                    ' Five positional placeholders: the values below are added in column order,
                    ' theme first and level last.
                    Using lpComando As New OleDbCommand("INSERT INTO tblQuestion ([idTheme], [idSubTheme], [QuestionText], [QuestionFormatType], [ComplexityLevel]) VALUES (?, ?, ?, ?, ?)", lpConexion)
                        lpComando.Parameters.AddWithValue("?", lpTheme.Id)
                        lpComando.Parameters.AddWithValue("?", lpSubtheme.Id)
                        lpComando.Parameters.AddWithValue("?", "Solve equation " & lpCiclo & " of level " & lpNivel)
                        lpComando.Parameters.AddWithValue("?", clsEnums.wgEnum_QuestionFormatType.Opcion_Multiple_Una)
                        ' Levels run 1 to 4 with two questions each, so eight rows are stored for
                        ' this subtheme.
                        lpComando.Parameters.AddWithValue("?", lpNivel)
                        lpComando.ExecuteNonQuery()
                    End Using
                Next
            Next
        End Using

        Dim lpQuestions As New clsQuestionsCol
        ' The subject id and the subtheme id, the latter as text, select the questions listed
        ' below.
        lpQuestions.LoadFilter(lpSubject.Id, "0", lpSubtheme.Id.ToString)
        Console.WriteLine("Questions of " & lpSubject.SubjectName & " / " & lpTheme.ThemeName & " / " & lpSubtheme.SubthemeName & ":")
        For Each lpQuestion As clsQuestion In lpQuestions
            Console.WriteLine("  " & lpQuestion.Id & ". " & lpQuestion.QuestionText & " (level " & lpQuestion.ComplexityLevel.ToString & ")")
        Next

        Dim lpStatus As New clsStatusBar
        lpStatus.IdSubject = lpSubject.Id
        ' IdSubject is set first, and the counts printed next are read only after
        ' Load_StatusSubject has run.
        lpStatus.Load_StatusSubject()
        Console.WriteLine("Status bar: " & lpStatus.SubjectTotalQuestions & " questions; basic " & lpStatus.BasicQuestions_Subject &
                          ", intermediate " & lpStatus.IntermediateQuestions_Subject & ", advanced " & lpStatus.AdvancedQuestions_Subject &
                          ", complex " & lpStatus.ComplexQuestions_Subject)

        ' The plan for a 10-question exam with the subject's shares.
        Dim lpPlan As New clsSlidersControl
        lpPlan.IdSubject = lpSubject.Id
        ' IdTheme takes an array; here it holds only the theme made above.
        lpPlan.IdTheme = {lpTheme.Id}
        ' At 10 questions the shares multiply out to 4, 3, 2 and 1, while only two questions were
        ' stored at each level.
        lpPlan.CountQuestions = 10
        lpPlan.ProportionBasicQuestions = lpSubject.ProportionBasicQuestions
        lpPlan.ProportionIntermediateQuestions = lpSubject.ProportionIntermediateQuestions
        lpPlan.ProportionAdvancedQuestions = lpSubject.ProportionAdvancedQuestions
        lpPlan.ProportionComplexQuestions = lpSubject.ProportionComplexQuestions
        ' All inputs are set before verifyUserConfiguration runs; Results and the Need and Dif
        ' values are read only after it.
        lpPlan.verifyUserConfiguration()
        Console.WriteLine("Plan for 10 questions (result " & lpPlan.Results & "): need " & lpPlan.NeedBasicQuestions & "/" &
                          lpPlan.NeedIntermediateQuestions & "/" & lpPlan.NeedAdvancedQuestions & "/" & lpPlan.NeedComplexQuestions &
                          ", short by " & lpPlan.DifBasicQuestions & "/" & lpPlan.DifIntermediateQuestions & "/" &
                          lpPlan.DifAdvancedQuestions & "/" & lpPlan.DifComplexQuestions)
    End Sub

End Module
