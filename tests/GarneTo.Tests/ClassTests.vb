Imports Xunit

''' <summary>Classes, and a class's grading scheme and grade sheet.</summary>
Public Class ClassTests
    Inherits GarneToTest

    ''' <summary>
    ''' Subject 1, school 2 and instructor 3 are fixed, and EndDate falls four months after
    ''' startDate. The new id is read back as MAX([idClass]).
    ''' </summary>
    Private Shared Function NewClass(ByVal name As String, ByVal startDate As Date, Optional ByVal outOfUse As Boolean = False) As UInteger
        Exec("INSERT INTO tblClass ([idSubject], [idSchool], [idInstructor], [ClassName], [StartDate], [EndDate], [Location], [OutOfUse]) VALUES (1, 2, 3, ?, ?, ?, 'Room 5', ?)",
             name, startDate, startDate.AddMonths(4), outOfUse)
        Return CUInt(Scalar("SELECT MAX([idClass]) AS value FROM tblClass"))
    End Function

    <Fact>
    Public Sub ActiveClassesAreListed()
        Dim id = NewClass("Algebra A", New Date(2026, 2, 1))
        NewClass("Algebra B", New Date(2026, 2, 1), outOfUse:=True)

        Dim classes As New clsClassesCol
        ' Load lists only classes not out of use, so the retired Algebra B is absent.
        classes.Load()
        Dim listed = Assert.Single(classes.Cast(Of clsClass))
        Assert.Equal(id, listed.Id)
        Assert.Equal("Algebra A", listed.ClassName)
        ' This EndDate is the start plus the four months NewClass adds.
        Assert.Equal(New Date(2026, 6, 1), listed.EndDate)
        Assert.Equal(2UI, listed.School.Id)
        Assert.False(listed.OutOfUse)
    End Sub

    <Fact>
    Public Sub LoadByAndsNameAndStartDateRange()
        NewClass("Algebra A", New Date(2026, 2, 1))
        NewClass("Algebra B", New Date(2026, 8, 1))
        NewClass("History", New Date(2026, 2, 1))
        NewClass("Algebra C", New Date(2026, 2, 1), outOfUse:=True)

        Dim classes As New clsClassesCol
        classes.ClassName = "algebra"
        classes.First_StartDate = New Date(2026, 1, 1)
        classes.Second_StartDate = New Date(2026, 3, 1)
        ' Name and start-date range are combined with AND. "algebra" in lower case matches
        ' "Algebra A". Algebra B starts outside the range, and Algebra C is retired.
        classes.LoadBy(_ClassName:=True, _StartDate:=True)
        Assert.Equal("Algebra A", Assert.Single(classes.Cast(Of clsClass)).ClassName)
    End Sub

    <Fact>
    Public Sub RollBackRemovesTheClassAndItsGradingRows()
        Dim id = NewClass("Algebra A", New Date(2026, 2, 1))
        Dim kept = NewClass("Algebra B", New Date(2026, 2, 1))
        For Each idClass In {id, kept}
            Exec("INSERT INTO tblClass_EvaluationCategory ([IdClass], [IdEvaluationCategory]) VALUES (?, 1)", idClass)
            Exec("INSERT INTO tblClass_Student ([idClass], [idStudent]) VALUES (?, 1)", idClass)
            Exec("INSERT INTO tblColumnOrder ([ColumnNumber], [TAG], [IdClass]) VALUES (1, 'EX', ?)", idClass)
        Next
        Dim classes As New clsClassesCol
        ' RollBack removes the class row and its rows in the three grading tables, leaving the
        ' other class untouched.
        classes.RollBack(id)

        classes.LoadAll()
        Assert.Equal(kept, Assert.Single(classes.Cast(Of clsClass)).Id)
        For Each table In {"tblClass_EvaluationCategory", "tblClass_Student", "tblColumnOrder"}
            ' Scalar returns MIN as a Long, so the kept id is widened to compare. The smallest
            ' remaining idClass being the kept class shows the other's rows are gone.
            Assert.Equal(CLng(kept), Scalar("SELECT MIN([idClass]) AS value FROM " & table))
        Next
    End Sub

    ''' <summary>Category 'Exams' weighing 60 in class 1, with student 1's row in it.</summary>
    Private Function GradingScheme() As clsClass_EvaluationCategory
        ' On a fresh database this first class gets id 1, which the ids below assume.
        NewClass("Algebra A", New Date(2026, 2, 1))
        Dim category As New clsEvaluationCategory
        category.Description = "Exams"
        category.TAG = "EX"
        category.Save()
        Dim weight As New clsClass_EvaluationCategory
        weight._Class.Id = 1
        weight.EvaluationCategory.Id = 1
        weight.Number = 3
        weight.Process = 1
        weight.Weight = 60
        weight.Save()
        Dim row As New clsClass_Student
        ' Save on the category weight has set its Id, which this row points to.
        row.Class_EvaluationCategory.Id = weight.Id
        row._Class.Id = 1
        row.Student.Id = 1
        row.EvaluationCategory.Id = 1
        ' An empty TAG is stored as NULL and loads back as "".
        row.TAG = ""
        row.Save()
        Return weight
    End Function

    <Fact>
    Public Sub CategoryWeightLoadsItsClassAndCategory()
        Dim saved = GradingScheme()
        Assert.Equal(1UI, saved.Id)

        Dim weight As New clsClass_EvaluationCategory
        weight.Id = saved.Id
        weight._Class.Id = 1
        weight.EvaluationCategory.Id = 1
        ' Load fills the nested class and category as well as the weight's own fields.
        weight.Load()
        Assert.Equal(60.0, weight.Weight)
        Assert.Equal("Algebra A", weight._Class.ClassName)
        Assert.Equal("Exams", weight.EvaluationCategory.Description)
        Dim byWeight As New clsClass_EvaluationCategoryCol
        byWeight.WeightDOWN = 59.5
        byWeight.WeightUP = 60.5
        ' A range of 59.5 to 60.5 around the stored 60 still matches under WithDecimalComma.
        WithDecimalComma(Sub() byWeight.LoadBy(_Weight:=True))
        Assert.Equal(1, byWeight.Count)
        Dim categories As New clsEvaluationCategoryCol
        categories.Load()
        Assert.Equal("EX", Assert.Single(categories.Cast(Of clsEvaluationCategory)).TAG)
    End Sub

    <Fact>
    Public Sub StudentRowLoadsItsCategoryWeightAndClass()
        GradingScheme()
        Assert.IsType(Of DBNull)(Scalar("SELECT [TAG] AS value FROM tblClass_Student"))

        Dim row As New clsClass_Student
        row._Class.Id = 1
        row.Student.Id = 1
        row.Load()
        Assert.Equal(3UI, row.Class_EvaluationCategory.Number)
        ' Process is a Short, so it is compared with 1S.
        Assert.Equal(1S, row.Class_EvaluationCategory.Process)
        Assert.Equal(60.0, row.Class_EvaluationCategory.Weight)
        Assert.Equal("Algebra A", row._Class.ClassName)
        Assert.Equal("", row.TAG)

        ' A fractional weight is written as a number; a row with no category can be deleted.
        Dim uncategorised As New clsClass_Student
        uncategorised._Class.Id = 1
        uncategorised.Student.Id = 2
        uncategorised.Weight = 2.5
        ' Save and Update run under WithDecimalComma, and the stored weight still reads back as
        ' 7.5.
        WithDecimalComma(AddressOf uncategorised.Save)
        uncategorised.Weight = 7.5
        WithDecimalComma(AddressOf uncategorised.Update)
        Assert.Equal(7.5, CDbl(Scalar("SELECT [Weight] AS value FROM tblClass_Student WHERE [IdStudent] = 2")))
        ' Deleting the row that has no category leaves only student 1's row.
        uncategorised.Delete()
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) AS value FROM tblClass_Student")))
    End Sub

    <Fact>
    Public Sub GradeSheetColumnsFollowTheirOrder()
        GradingScheme()
        Exec("UPDATE tblClass_Student SET [TAG] = 'EX'")
        For Each number In {2UI, 1UI}
            Dim column As New clsColumnOrder
            column.ColumnOrder = number
            column.TAG = If(number = 2, "EX", "HW")
            column._Class.Id = 1
            ' Columns are saved in the order 2, then 1. Order 2 carries the EX tag, and order 1
            ' carries HW, which has no category.
            column.Save()
        Next

        Dim probe As New clsColumnOrder
        Assert.True(probe.ExistsRecord(1, 2))
        ' Only orders 1 and 2 were saved for class 1, so order 3 is not found.
        Assert.False(probe.ExistsRecord(1, 3))
        Dim sheet As New clsEvaluationCategoryColumnOrderCol
        sheet.Load(1)
        ' Only the EX column matches a category and the students' TAG, so the sheet holds one
        ' column, number 2, with weight 60.
        Dim column1 = Assert.Single(sheet.Cast(Of clsEvaluationCategoryColumnOrder))
        Assert.Equal(2S, column1.ColumnNumber)
        Assert.Equal(60.0, column1.Weight)
    End Sub

End Class
