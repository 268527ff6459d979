Imports Xunit

''' <summary>Students, schools, the instructor profile and the calendar owners.</summary>
Public Class PeopleTests
    Inherits GarneToTest

    ''' <summary>
    ''' Saves one student through clsStudent with gender 1 and an email built from the lowercased
    ''' name.
    ''' </summary>
    Private Shared Sub NewStudent(ByVal name As String, ByVal fatherSurname As String, ByVal motherSurname As String, ByVal controlNumber As Long)
        Dim student As New clsStudent
        student.Name = name
        student.FatherSurname = fatherSurname
        student.MotherSurname = motherSurname
        student.AlumnControlNumber = controlNumber
        student.Gender = 1
        student.Email = name.ToLower & "@school.example"
        student.Save()
    End Sub

    <Fact>
    Public Sub StudentsAreSavedAndFoundByNamePart()
        ' An apostrophe in the surname and an empty mother surname, both checked below.
        NewStudent("Ana", "O'Neil", "", 2041)
        NewStudent("Juan", "Perez", "Diaz", 2042)

        Dim students As New clsStudentsCol
        ' "neil" finds "O'Neil", so the surname filter is a case-insensitive part match that copes
        ' with the apostrophe.
        students.FatherSurName = "neil"
        students.LoadBy(_FatherSurName:=True)
        Dim found = Assert.Single(students.Cast(Of clsStudent))
        Assert.Equal("Ana", found.Name)
        Assert.Equal(2041L, found.AlumnControlNumber)
        ' An empty mother surname is stored as DBNull, not as an empty string.
        Assert.IsType(Of DBNull)(Scalar("SELECT [MotherSurname] AS value FROM tblStudent WHERE [Name] = 'Ana'"))
    End Sub

    <Fact>
    Public Sub RetiredStudentsLeaveTheListButStayReadable()
        NewStudent("Ana", "Lopez", "Diaz", 1)
        NewStudent("Luis", "Ruiz", "Gil", 2)
        Dim student As New clsStudent
        student.Id = 1
        ' Delete retires the student rather than removing the row: Load then finds nothing, while
        ' Load2 still reads it with OutOfUse set.
        student.Delete()

        Dim students As New clsStudentsCol
        students.Load()
        Assert.Equal("Luis", Assert.Single(students.Cast(Of clsStudent)).Name)
        student.Load()
        Assert.Equal("", student.Name)
        student.Load2()
        Assert.Equal("Ana", student.Name)
        Assert.True(student.OutOfUse)
    End Sub

    <Fact>
    Public Sub SchoolIsSavedWithItsInstructorLink()
        Dim school As New clsSchool
        school.SchoolName = "North High"
        school.City = "Monterrey"
        ' Save with an argument links the school to instructor 5; the other school has no link, so
        ' the idInstructor filter returns only North High.
        school.Save(5UI)
        Dim other As New clsSchool
        other.SchoolName = "South High"
        other.Save()

        Assert.Equal(1UI, school.Id)
        Dim schools As New clsSchoolsCol
        schools.idInstructor = 5
        schools.LoadBy(idInstructor:=True)
        Assert.Equal("North High", Assert.Single(schools.Cast(Of clsSchool)).SchoolName)
    End Sub

    <Fact>
    Public Sub SchoolsWithClassesFollowTheClassesState()
        For Each name In {"North", "South"}
            Dim school As New clsSchool
            school.SchoolName = name
            school.Save()
        Next
        ' Only school 2, South, gets a class, and that class is retired.
        Exec("INSERT INTO tblClass ([idSchool], [ClassName], [OutOfUse]) VALUES (2, 'Group A', TRUE)")

        Dim retired As New clsSchoolsCol
        ' True lists schools whose classes are retired; North has no class, so it appears in
        ' neither list.
        retired.LoadSchoolsinClasses(True)
        Assert.Equal("South", Assert.Single(retired.Cast(Of clsSchool)).SchoolName)
        Dim active As New clsSchoolsCol
        active.LoadSchoolsinClasses(False)
        Assert.Equal(0, active.Count)
    End Sub

    <Fact>
    Public Sub InstructorProfileIsSavedOnceAndOwnsTheCalendar()
        Dim instructor As New clsInstructor
        instructor.Name = "Maria"
        instructor.FatherSurname = "Gomez"
        instructor.Login = "mgomez"
        instructor.Password = "Secret?"
        ' The second Save changes the login of the same profile: Load finds id 1 with login
        ' "maria", and there is a single owner row.
        instructor.Save()
        instructor.Login = "maria"
        instructor.Save()

        Dim loaded As New clsInstructor
        loaded.Load()
        Assert.Equal(1UI, loaded.Id)
        Assert.Equal("maria", loaded.Login)
        Dim instructors As New clsInstructorsCol
        ' Login and password match regardless of case: "MARIA" and "secret?" find "maria" and
        ' "Secret?".
        instructors.Login = "MARIA"
        instructors.Password = "secret?"
        instructors.LoadBy(_Login:=True, _Password:=True)
        Assert.Single(instructors)
        Dim owners As New clsOwnersCol
        owners.Load()
        Assert.Equal(1UI, Assert.Single(owners.Cast(Of clsOwners)).OwnerKey.Id)
        loaded.Name = "Marta"
        ' Update also renames the instructor's owner row, as the name read from tblOwners shows.
        loaded.Update()
        Assert.StartsWith("Marta Gomez", CStr(Scalar("SELECT [Name] AS value FROM tblOwners")))
    End Sub

    <Fact>
    Public Sub DeletingTheInstructorRemovesOwnerAndRetiresClasses()
        Dim instructor As New clsInstructor
        instructor.Name = "Maria"
        instructor.Save()
        instructor.Load()
        ' One appointment for owner 1 and one class of instructor 1, to see what Delete does to
        ' each.
        Exec("INSERT INTO tblAppointments ([OwnerKey]) VALUES (1)")
        Exec("INSERT INTO tblClass ([idInstructor], [ClassName]) VALUES (1, 'Group A')")
        instructor.Delete()

        ' Delete removed the owner and its appointments, left the class retired rather than
        ' deleted, and emptied the instructor list.
        Assert.Equal(0L, Scalar("SELECT COUNT(*) AS value FROM tblOwners"))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) AS value FROM tblAppointments"))
        Dim classes As New clsClassesCol
        classes.LoadOutOfUse()
        Assert.Equal("Group A", Assert.Single(classes.Cast(Of clsClass)).ClassName)
        Dim instructors As New clsInstructorsCol
        instructors.Load()
        Assert.Equal(0, instructors.Count)
    End Sub

    <Fact>
    Public Sub OwnersAreListedAndFilteredByName()
        For Each name In {"Maria Gomez", "Pedro Ruiz"}
            Dim owner As New clsOwners
            ' Maria gets owner key 1 and Pedro key 2.
            owner.OwnerKey.Id = If(name.StartsWith("M"), 1UI, 2UI)
            owner.Name = name
            owner.Visible = True
            owner.Save()
        Next

        Dim owners As New clsOwnersCol
        owners.Load()
        Assert.Equal(2, owners.Count)
        Dim byName As New clsOwnersCol
        byName.Name = "ruiz"
        byName.Visible = True
        ' "ruiz" with Visible set finds only Pedro's owner, key 2.
        byName.LoadBy(_Name:=True, _Visible:=True)
        Assert.Equal(2UI, Assert.Single(byName.Cast(Of clsOwners)).OwnerKey.Id)
        Exec("INSERT INTO tblAppointments ([OwnerKey]) VALUES (1)")
        Exec("INSERT INTO tblAppointments ([OwnerKey]) VALUES (2)")
        ' Deleting owner 2 removes its appointment and leaves owner 1's.
        byName.Cast(Of clsOwners).Single().Delete()
        Assert.Equal(1L, Scalar("SELECT [OwnerKey] AS value FROM tblAppointments"))
        Assert.Equal(1L, Scalar("SELECT COUNT(*) AS value FROM tblAppointments"))
    End Sub

End Class
