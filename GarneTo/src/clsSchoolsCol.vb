' Loads school records from an OLE DB database into a typed collection of clsSchool objects and
' keeps anything else out of it. Load reads every school not marked out of use. LoadBy adds a
' filter for each flag the caller passes, using values set beforehand through the write-only
' properties. LoadSchoolsinClasses reads the distinct schools that have classes with a given
' out-of-use state. Each loader opens its own connection from ConnectionString and appends rows
' through Add, so the CollectionBase validation hooks check every inserted item.
Imports GarneTo.clsGeneral
Imports System.Data.OleDb


''' <summary>
''' Strongly typed wrapper over CollectionBase: callers use Item, Add, Remove and the other members
''' below, while the overridden hooks stop a non-clsSchool object from entering through the untyped
''' IList interface.
''' </summary>
Public Class clsSchoolsCol
    Inherits Collections.CollectionBase

    ''' <summary>
    ''' Unfiltered query used by Load. Column names must match the names read in the loaders' reader
    ''' loops, because every field is fetched by name.
    ''' </summary>
    Private wpSelectQry As String = " SELECT    [idSchool], " &
                                                  "[SchoolName], " &
                                                  "[Address], " &
                                                  "[Address2], " &
                                                  "[City], " &
                                                  "[State], " &
                                                  "[PostCode], " &
                                                  "[Slogan], " &
                                                  "[Telephone], " &
                                                  "[Fax], " &
                                                  "[Email], " &
                                                  "[WebSite],[Logo] " &
                                    " FROM      tblSchool " &
                                    " WHERE     [OutOfUse] = FALSE "

    ''' <summary>
    ''' Same columns as wpSelectQry, but with a {0} placeholder after the fixed OutOfUse test.
    ''' LoadBy fills it with a string of " AND ..." clauses, so every added clause must begin with
    ''' AND.
    ''' </summary>
    Private wpSelectBy1 As String = " SELECT    [idSchool], " &
                                                  "[SchoolName], " &
                                                  "[Address], " &
                                                  "[Address2], " &
                                                  "[City], " &
                                                  "[State], " &
                                                  "[PostCode], " &
                                                  "[Slogan], " &
                                                  "[Telephone], " &
                                                  "[Fax], " &
                                                  "[Email], " &
                                                  "[WebSite],[Logo] " &
                                    " FROM      tblSchool " &
                                    " WHERE     [OutOfUse] = FALSE  " &
                                    " {0} "

    ''' <summary>
    ''' Used by LoadBy when instructor filtering is requested. The join to tblInstructor_School
    ''' keeps only schools linked to an instructor, and the S. and InS. aliases are why LoadBy's
    ''' clauses in that branch carry those prefixes.
    ''' </summary>
    Private wpSelectBy2 As String = " SELECT      S.[idSchool], " &
                                                  "S.[SchoolName], " &
                                                  "S.[Address], " &
                                                  "S.[Address2], " &
                                                  "S.[City], " &
                                                  "S.[State], " &
                                                  "S.[PostCode], " &
                                                  "S.[Slogan], " &
                                                  "S.[Telephone], " &
                                                  "S.[Fax], " &
                                                  "S.[Email], " &
                                                  "S.[WebSite], " &
                                                  "S.[Logo] " &
                                    " FROM        tblSchool As S " &
                                    " INNER JOIN  tblInstructor_School As InS " &
                                    " ON          InS.[idSchool] = S.[idSchool] " &
                                    " WHERE       S.[OutOfUse] = FALSE  " &
                                    " {0} "

    ''' <summary>
    ''' Used by LoadSchoolsinClasses. DISTINCT makes a school with several matching classes come
    ''' back once. {0} receives the literal TRUE or FALSE compared with the class's OutOfUse column.
    ''' </summary>
    Private wpSelectby3 As String = " SELECT     DISTINCT             SC.[idSchool]  , " &
                                    "         SC.[SchoolName]  , " &
                                    "         SC.[SchoolName]   , " &
                                    "         SC.[Address]  , " &
                                    "         SC.[Address2]  , " &
                                    "         SC.[City]  , " &
                                    "         SC.[State]  , " &
                                    "         SC.[PostCode]  , " &
                                    "         SC.[Slogan]  , " &
                                    "         SC.[Telephone]  , " &
                                    "         SC.[Fax]  , " &
                                    "         SC.[Email]  , " &
                                    "         SC.[WebSite]  , " &
                                    "         SC.[Logo]  " &
                                    " FROM       tblSchool AS SC " &
                                    " INNER JOIN tblClass AS CL " &
                                    " ON         SC.[idSchool] = CL.[idSchool] " &
                                    " WHERE      CL.[OutOfUse]= {0} "


    ''' <summary>
    ''' Instructor id that LoadBy puts into the join filter. It stays 0 until the property is set,
    ''' so LoadBy(idInstructor:=True) without a prior assignment filters on instructor 0.
    ''' </summary>
    Private wpidInstructor As UInt32 = 0

    ''' <summary>
    ''' The filter fields below are read only by LoadBy, and only when the matching flag is True.
    ''' They keep their values between calls, so a later LoadBy reuses whatever was set last.
    ''' </summary>
    Private wpSchoolName As String = ""
    Private wpAddress As String = ""
    Private wpAddress2 As String = ""
    Private wpCity As String = ""
    Private wpState As String = ""
    Private wpPostCode As String = ""
    Private wpSlogan As String = ""
    Private wpTelephone As String = ""
    Private wpFax As String = ""
    Private wpEmail As String = ""
    Private wpWebSite As String = ""


    ''' <summary>
    ''' Search values can only be set, not read back; they are input for LoadBy and have no effect
    ''' on Load or LoadSchoolsinClasses.
    ''' </summary>
    Public WriteOnly Property idInstructor() As UInt32
        Set(ByVal value As UInt32)
            wpidInstructor = value
        End Set
    End Property

    Public WriteOnly Property SchoolName() As String
        Set(ByVal value As String)
            wpSchoolName = value
        End Set
    End Property

    Public WriteOnly Property Address() As String
        Set(ByVal value As String)
            wpAddress = value
        End Set
    End Property

    Public WriteOnly Property Address2() As String
        Set(ByVal value As String)
            wpAddress2 = value
        End Set
    End Property

    Public WriteOnly Property City() As String
        Set(ByVal value As String)
            wpCity = value
        End Set
    End Property

    Public WriteOnly Property State() As String
        Set(ByVal value As String)
            wpState = value
        End Set
    End Property

    Public WriteOnly Property PostCode() As String
        Set(ByVal value As String)
            wpPostCode = value
        End Set
    End Property

    Public WriteOnly Property Slogan() As String
        Set(ByVal value As String)
            wpSlogan = value
        End Set
    End Property

    Public WriteOnly Property Telephone() As String
        Set(ByVal value As String)
            wpTelephone = value
        End Set
    End Property

    Public WriteOnly Property Fax() As String
        Set(ByVal value As String)
            wpFax = value
        End Set
    End Property

    Public WriteOnly Property Email() As String
        Set(ByVal value As String)
            wpEmail = value
        End Set
    End Property

    Public WriteOnly Property WebSite() As String
        Set(ByVal value As String)
            wpWebSite = value
        End Set
    End Property

    ''' <summary>
    ''' Index is zero-based and passed straight to the underlying list, so an out-of-range index
    ''' raises an exception from the list. Setting an item goes through OnValidate and OnSet.
    ''' </summary>
    Default Property Item(ByVal index As Integer) As clsSchool
        Get
            Return CType(MyBase.List(index), clsSchool)
        End Get
        Set(ByVal value As clsSchool)
            MyBase.List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position where the item was placed, which is the new last position.
    ''' Each loader uses this method to append rows.
    ''' </summary>
    Public Function Add(ByVal value As clsSchool) As Integer

        Return (MyBase.List.Add(value))
    End Function

    ''' <summary>
    ''' Returns -1 when the item is not in the list; matching uses the list's equality test on
    ''' clsSchool.
    ''' </summary>
    Public Function indexof(ByVal value As clsSchool) As Integer

        Return (MyBase.List.IndexOf(value))
    End Function

    ''' <summary>
    ''' The underlying CollectionBase raises an ArgumentException when the item is not present,
    ''' rather than ignoring the request.
    ''' </summary>
    Public Sub Remove(ByVal value As clsSchool)
        MyBase.List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsSchool) As Boolean
        ' If value is not of type clsSchool, this will return false.
        Return (MyBase.List.Contains(Value))
    End Function


    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The check compares exact runtime types, so an instance of a class derived from clsSchool
        ' is rejected as well. A value of Nothing fails earlier, with a NullReferenceException
        ' from GetType instead of this ArgumentException.
        If Not value.GetType() Is Type.GetType("GarneTo.clsSchool") Then
            Throw New ArgumentException("Value must be of type clsSchool.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Same exact-type test applied before an item is taken out of the list.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is Type.GetType("GarneTo.clsSchool") Then
            Throw New ArgumentException("Value must be of type clsSchool.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Only the incoming value is checked; oldValue has already passed validation when it was
    ''' added.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType() Is Type.GetType("GarneTo.clsSchool") Then
            Throw New ArgumentException("newValue must be of type clsSchool.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this hook for insert, remove and set operations, so the type rule holds
    ''' even when callers bypass the typed members.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is Type.GetType("GarneTo.clsSchool") Then
            Throw New ArgumentException("value must be of type clsSchool.")
        End If
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Appends every school whose OutOfUse is FALSE to whatever the collection already holds.
    ''' Nothing is cleared first, so calling it twice lists each school twice.
    ''' </summary>
    Public Sub Load()

        Dim LoadCmd As OleDbCommand
        ' The connection is created before Try so the Catch block can always dispose it and the
        ' command.
        Dim LoadCn As New OleDbConnection(ConnectionString)
        LoadCmd = New OleDbCommand(wpSelectQry, LoadCn)
        LoadCmd.CommandType = CommandType.Text

        Try

            LoadCn.Open()

            Dim myReader As OleDbDataReader = LoadCmd.ExecuteReader()

            Dim LoadClass As clsSchool

            With myReader

                Do While .Read()

                    LoadClass = New clsSchool
                    ' The id is converted directly with no null test. A null or negative id
                    ' throws, and control moves to the Catch block.
                    LoadClass.Id = CType(.Item("idSchool"), UInt32)
                    ' IIf evaluates both branches, but only the chosen one is converted. A
                    ' database null becomes an empty string, so callers never get Nothing in these
                    ' text properties.
                    LoadClass.SchoolName = CType(IIf(IsDBNull(.Item("SchoolName")), "", .Item("SchoolName")), String)
                    LoadClass.Address = CType(IIf(IsDBNull(.Item("Address")), "", .Item("Address")), String)
                    LoadClass.Address2 = CType(IIf(IsDBNull(.Item("Address2")), "", .Item("Address2")), String)
                    LoadClass.City = CType(IIf(IsDBNull(.Item("City")), "", .Item("City")), String)
                    LoadClass.State = CType(IIf(IsDBNull(.Item("State")), "", .Item("State")), String)
                    LoadClass.PostCode = CType(IIf(IsDBNull(.Item("PostCode")), "", .Item("PostCode")), String)
                    LoadClass.Slogan = CType(IIf(IsDBNull(.Item("Slogan")), "", .Item("Slogan")), String)
                    LoadClass.Telephone = CType(IIf(IsDBNull(.Item("Telephone")), "", .Item("Telephone")), String)
                    LoadClass.Fax = CType(IIf(IsDBNull(.Item("Fax")), "", .Item("Fax")), String)
                    LoadClass.Email = CType(IIf(IsDBNull(.Item("Email")), "", .Item("Email")), String)
                    LoadClass.WebSite = CType(IIf(IsDBNull(.Item("WebSite")), "", .Item("WebSite")), String)
                    LoadClass.Logo = CType(IIf(IsDBNull(.Item("Logo")), "", .Item("Logo")), String)

                    ' Rows read before a failure stay in the collection, because the Catch block
                    ' does not remove them.
                    Me.Add(LoadClass)
                    LoadClass = Nothing

                Loop

            End With

            myReader = Nothing
            LoadCmd.Dispose()

            LoadCn.Close()
            LoadCn.Dispose()
            LoadCn = Nothing
        Catch ex As Exception

            LoadCmd.Dispose()

            ' The connection may have failed to open, so Close is called only when it is actually
            ' open; Dispose runs in either case.
            If LoadCn.State = ConnectionState.Open Then LoadCn.Close()
            LoadCn.Dispose()
            LoadCn = Nothing

            ' The new exception keeps the original as InnerException and puts the method name in
            ' front of its message, so the failing loader is visible higher up.
            Throw New Exception("clsSchoolsCol.Load: " & ex.Message.ToString, ex)

        End Try

    End Sub


    ''' <summary>
    ''' Each flag turns on one filter whose value comes from the property of the same name, so
    ''' properties must be set before this call. With no flags set the placeholder gets an empty
    ''' string, and the result equals Load.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal idInstructor As Boolean = False,
                      Optional ByVal SchoolName As Boolean = False,
                      Optional ByVal Address As Boolean = False,
                      Optional ByVal Address2 As Boolean = False,
                      Optional ByVal City As Boolean = False,
                      Optional ByVal State As Boolean = False,
                      Optional ByVal PostCode As Boolean = False,
                      Optional ByVal Slogan As Boolean = False,
                      Optional ByVal Telephone As Boolean = False,
                      Optional ByVal Fax As Boolean = False,
                      Optional ByVal Email As Boolean = False,
                      Optional ByVal WebSite As Boolean = False)

        Dim selectQuery As String = ""
        Dim where As String = ""

        ' The instructor flag picks the joined query. This is why the other clauses in this branch
        ' use the S. alias: column names like SchoolName would be ambiguous only by convention,
        ' but idSchool exists in both tables.
        If idInstructor Then
            selectQuery = wpSelectBy2
            ' The instructor id is numeric, so it is concatenated without quotes.
            where = where & " AND InS.[idInstructor] = " & wpidInstructor
            ' The name, address, city, state, postcode and slogan fields are compared with LIKE,
            ' so wildcard characters in the stored value act as patterns. Single quotes are
            ' doubled to keep the literal intact. For example, SchoolName "O'Brien%" yields " AND
            ' S.[SchoolName] LIKE 'O''Brien%'".
            If SchoolName Then where = where & " AND S.[SchoolName] LIKE '" & wpSchoolName.Replace("'", "''") & "'"
            If Address Then where = where & " AND S.[Address] LIKE '" & wpAddress.Replace("'", "''") & "'"
            If Address2 Then where = where & " AND S.[Address2] LIKE '" & wpAddress2.Replace("'", "''") & "'"
            If City Then where = where & " AND S.[City] LIKE '" & wpCity.Replace("'", "''") & "'"
            If State Then where = where & " AND S.[State] LIKE '" & wpState.Replace("'", "''") & "'"
            If PostCode Then where = where & " AND S.[PostCode] LIKE '" & wpPostCode.Replace("'", "''") & "'"
            If Slogan Then where = where & " AND S.[Slogan] LIKE '" & wpSlogan.Replace("'", "''") & "'"
            ' Telephone, fax, email and website use exact equality, so a wildcard in these values
            ' is matched literally.
            If Telephone Then where = where & " AND S.[Telephone] = '" & wpTelephone.Replace("'", "''") & "'"
            If Fax Then where = where & " AND S.[Fax] = '" & wpFax.Replace("'", "''") & "'"
            If Email Then where = where & " AND S.[Email] = '" & wpEmail.Replace("'", "''") & "'"
            If WebSite Then where = where & " AND S.[WebSite] = '" & wpWebSite.Replace("'", "''") & "'"
        Else
            ' The same clauses without aliases, since only tblSchool is queried here.
            selectQuery = wpSelectBy1
            If SchoolName Then where = where & " AND [SchoolName] LIKE '" & wpSchoolName.Replace("'", "''") & "'"
            If Address Then where = where & " AND [Address] LIKE '" & wpAddress.Replace("'", "''") & "'"
            If Address2 Then where = where & " AND [Address2] LIKE '" & wpAddress2.Replace("'", "''") & "'"
            If City Then where = where & " AND [City] LIKE '" & wpCity.Replace("'", "''") & "'"
            If State Then where = where & " AND [State] LIKE '" & wpState.Replace("'", "''") & "'"
            If PostCode Then where = where & " AND [PostCode] LIKE '" & wpPostCode.Replace("'", "''") & "'"
            If Slogan Then where = where & " AND [Slogan] LIKE '" & wpSlogan.Replace("'", "''") & "'"
            If Telephone Then where = where & " AND [Telephone] = '" & wpTelephone.Replace("'", "''") & "'"
            If Fax Then where = where & " AND [Fax] = '" & wpFax.Replace("'", "''") & "'"
            If Email Then where = where & " AND [Email] = '" & wpEmail.Replace("'", "''") & "'"
            If WebSite Then where = where & " AND [WebSite] = '" & wpWebSite.Replace("'", "''") & "'"
        End If

        ' The where text goes in as a format argument, not as part of the format string, so braces
        ' inside user values do not disturb String.Format. For example, the City flag alone with
        ' City "Rome" turns {0} into " AND [City] LIKE 'Rome'".
        selectQuery = String.Format(selectQuery, where)



        Dim LoadCmd As OleDbCommand
        Dim LoadCn As New OleDbConnection(ConnectionString)
        LoadCmd = New OleDbCommand(selectQuery, LoadCn)
        LoadCmd.CommandType = CommandType.Text


        Try

            LoadCn.Open()

            Dim myReader As OleDbDataReader = LoadCmd.ExecuteReader()

            Dim LoadClass As clsSchool

            With myReader

                Do While .Read()

                    LoadClass = New clsSchool
                    ' This reader loop matches Load's field by field; a column added to the
                    ' queries must be read in every loader.
                    LoadClass.Id = CType(.Item("idSchool"), UInt32)
                    LoadClass.SchoolName = CType(IIf(IsDBNull(.Item("SchoolName")), "", .Item("SchoolName")), String)
                    LoadClass.Address = CType(IIf(IsDBNull(.Item("Address")), "", .Item("Address")), String)
                    LoadClass.Address2 = CType(IIf(IsDBNull(.Item("Address2")), "", .Item("Address2")), String)
                    LoadClass.City = CType(IIf(IsDBNull(.Item("City")), "", .Item("City")), String)
                    LoadClass.State = CType(IIf(IsDBNull(.Item("State")), "", .Item("State")), String)
                    LoadClass.PostCode = CType(IIf(IsDBNull(.Item("PostCode")), "", .Item("PostCode")), String)
                    LoadClass.Slogan = CType(IIf(IsDBNull(.Item("Slogan")), "", .Item("Slogan")), String)
                    LoadClass.Telephone = CType(IIf(IsDBNull(.Item("Telephone")), "", .Item("Telephone")), String)
                    LoadClass.Fax = CType(IIf(IsDBNull(.Item("Fax")), "", .Item("Fax")), String)
                    LoadClass.Email = CType(IIf(IsDBNull(.Item("Email")), "", .Item("Email")), String)
                    LoadClass.WebSite = CType(IIf(IsDBNull(.Item("WebSite")), "", .Item("WebSite")), String)
                    LoadClass.Logo = CType(IIf(IsDBNull(.Item("Logo")), "", .Item("Logo")), String)

                    Me.Add(LoadClass)
                    LoadClass = Nothing

                Loop

            End With

            myReader = Nothing
            LoadCmd.Dispose()

            LoadCn.Close()
            LoadCn.Dispose()
            LoadCn = Nothing
        Catch ex As Exception

            LoadCmd.Dispose()

            If LoadCn.State = ConnectionState.Open Then LoadCn.Close()
            LoadCn.Dispose()
            LoadCn = Nothing

            ' Wrapped the same way as in Load, with this method's name in front of the message.
            Throw New Exception("clsSchoolsCol.LoadBy: " & ex.Message.ToString, ex)

        End Try


    End Sub
    ''' <summary>
    ''' The flag is taken ByRef but only read, never assigned. True lists schools that have
    ''' out-of-use classes and False lists schools that have active ones. A school can appear under
    ''' either value. Unlike Load and LoadBy, this query does not test the school's own OutOfUse
    ''' column.
    ''' </summary>
    Public Sub LoadSchoolsinClasses(ByRef prmClassOutOfUse As Boolean)

        ' All three objects start as Nothing, so the Catch block can tell how far setup got before
        ' a failure.
        Dim LoadCn As OleDbConnection = Nothing
        Dim LoadCmd As OleDbCommand = Nothing
        Dim myReader As OleDbDataReader = Nothing
        Try

            LoadCn = New OleDbConnection(ConnectionString)
            LoadCn.Open()
            ' The Boolean becomes the literal TRUE or FALSE in the SQL text. For example, False
            ' produces "WHERE CL.[OutOfUse]= FALSE".
            LoadCmd = New System.Data.OleDb.OleDbCommand(String.Format(wpSelectby3, IIf(prmClassOutOfUse, "TRUE", "FALSE")), LoadCn)
            myReader = LoadCmd.ExecuteReader()

            Dim LoadClass As clsSchool

            With myReader

                Do While .Read()

                    ' Read returning True already means a current row exists, so this test passes
                    ' for every row the loop handles.
                    If .HasRows Then
                        LoadClass = New clsSchool
                        LoadClass.Id = CType(.Item("idSchool"), UInt32)
                        LoadClass.SchoolName = CType(IIf(IsDBNull(.Item("SchoolName")), "", .Item("SchoolName")), String)
                        LoadClass.Address = CType(IIf(IsDBNull(.Item("Address")), "", .Item("Address")), String)
                        LoadClass.Address2 = CType(IIf(IsDBNull(.Item("Address2")), "", .Item("Address2")), String)
                        LoadClass.City = CType(IIf(IsDBNull(.Item("City")), "", .Item("City")), String)
                        LoadClass.State = CType(IIf(IsDBNull(.Item("State")), "", .Item("State")), String)
                        LoadClass.PostCode = CType(IIf(IsDBNull(.Item("PostCode")), "", .Item("PostCode")), String)
                        LoadClass.Slogan = CType(IIf(IsDBNull(.Item("Slogan")), "", .Item("Slogan")), String)
                        LoadClass.Telephone = CType(IIf(IsDBNull(.Item("Telephone")), "", .Item("Telephone")), String)
                        LoadClass.Fax = CType(IIf(IsDBNull(.Item("Fax")), "", .Item("Fax")), String)
                        LoadClass.Email = CType(IIf(IsDBNull(.Item("Email")), "", .Item("Email")), String)
                        LoadClass.WebSite = CType(IIf(IsDBNull(.Item("WebSite")), "", .Item("WebSite")), String)
                        LoadClass.Logo = CType(IIf(IsDBNull(.Item("Logo")), "", .Item("Logo")), String)
                        Me.Add(LoadClass)
                        LoadClass = Nothing
                    End If
                Loop

            End With


            ' The reader is closed before the connection, which frees the connection for Close and
            ' Dispose.
            myReader.Close()
            myReader = Nothing

            LoadCmd.Dispose()
            LoadCmd = Nothing

            LoadCn.Close()
            LoadCn.Dispose()
            LoadCn = Nothing
        Catch ex As Exception
            myReader = Nothing
            LoadCmd = Nothing
            ' The connection may be Nothing if its constructor failed, so it is tested before its
            ' State is read.
            If LoadCn IsNot Nothing AndAlso LoadCn.State = ConnectionState.Open Then LoadCn.Close()
            LoadCn = Nothing
            Throw New Exception("clsSchoolsCol.LoadSchoolsinClasses: " & ex.Message.ToString, ex)

        End Try

    End Sub


End Class
