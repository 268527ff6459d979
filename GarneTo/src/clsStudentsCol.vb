Imports System.Data.OleDb

''' <summary>
''' A strongly typed list of clsStudent. The write-only properties do not describe any item in the
''' list; they hold the filter values that LoadBy reads.
''' </summary>
Public Class clsStudentsCol
    Inherits CollectionBase

#Region " Declaration of Private Variables "
    ''' <summary>
    ''' These are filter values for LoadBy, and each one is used only when its matching flag is
    ''' passed as True.
    ''' </summary>
    Private wpIdStudent As UInteger
    Private wpName As String
    Private wpFatherSurName As String
    Private wpMotheSurName As String
    Private wpAlumnControlNumber As UInteger
    Private wpGender As Byte
    Private wpEmail As String
    Private wpTelephone As String
    Private wpCellphone As String
    Private wpOutOfUse As Boolean

    ''' <summary>
    ''' Load depends on this query for its rule: it returns only rows with OutOfUse = FALSE, sorted
    ''' by name, then father's surname, then mother's surname.
    ''' </summary>
    Private wpSelectQry As String = " SELECT   " & _
                                    " [idStudent] ," & _
                                    "          [Name] ," & _
                                    "          [FatherSurname] ," & _
                                    "          [MotherSurname] ," & _
                                    "          [AlumnControlNumber] ," & _
                                    "          [Gender] ," & _
                                    "          [Email] ," & _
                                    "          [Telephone] ," & _
                                    "          [Cellphone] ," & _
                                    "          [OutOfUse] " & _
                                    " FROM     " & _
                                    " tblStudent" & _
                                    " WHERE    " & _
                                    " [OutOfUse] = FALSE " & _
                                    " ORDER BY " & _
                                    " [Name], [FatherSurname], [MotherSurname] "

    ''' <summary>
    ''' {0} is replaced by the WHERE conditions built in LoadBy. This query has no ORDER BY and no
    ''' OutOfUse condition of its own.
    ''' </summary>
    Private wpSelectBy As String = " SELECT    " & _
                                    " [idStudent] ," & _
                                    "          [Name] ," & _
                                    "          [FatherSurname] ," & _
                                    "          [MotherSurname] ," & _
                                    "          [AlumnControlNumber] ," & _
                                    "          [Gender] ," & _
                                    "          [Email] ," & _
                                    "          [Telephone] ," & _
                                    "          [Cellphone] ," & _
                                    "          [OutOfUse] " & _
                                    " FROM     " & _
                                    " tblStudent " & _
                                    " WHERE    " & _
                                    " {0} "

    ''' <summary>
    ''' DISTINCT keeps a student who is linked to the class by more than one tblClass_Student row
    ''' from appearing twice. Rows are ordered by control number, unlike Load, which orders by name.
    ''' Retired students are not excluded.
    ''' </summary>
    Private wpSelectStudentsClass As String = " SELECT DISTINCT S.[idStudent] " & _
                                              " ,               S.[Name] " & _
                                              " ,               S.[FatherSurname] " & _
                                              " ,               S.[MotherSurname]  " & _
                                              " ,               S.[AlumnControlNumber] " & _
                                              " ,               S.[Gender] " & _
                                              " ,               S.[Email] " & _
                                              " ,               S.[Telephone] " & _
                                              " ,               S.[Cellphone]" & _
                                              " ,                S.[OutOfUse] " & _
                                              " FROM            tblStudent As S " & _
                                              " INNER JOIN      tblClass_Student As CS " & _
                                              " ON              CS.[idStudent] = S.[idStudent] " & _
                                              " WHERE           CS.[idClass] = {0} " & _
                                              " ORDER BY        S.[AlumnControlNumber] "
#End Region

#Region " Interface Properties "
    ''' <summary>
    ''' Propiedad para poner valor a wpIdStudent, que es un identificador primario.
    ''' En Microsoft Access es de tipo Long.
    ''' </summary>
    ''' <value>Must be a little integer.</value>
    Public WriteOnly Property IdStudent() As UInteger
        Set(ByVal value As UInteger)
            wpIdStudent = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para poner valor a wpName que tiene el nombre del alumno
    ''' </summary>
    ''' <value>Is an string</value>
    Public WriteOnly Property Name() As String
        Set(ByVal value As String)
            wpName = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para poner valor a wpFatherSurName que contiene el 
    ''' apellido paterno del alumno.
    ''' </summary>
    ''' <value>Is a String</value>
    Public WriteOnly Property FatherSurName() As String
        Set(ByVal value As String)
            wpFatherSurName = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para darle valor a wpMotheSurName que contiene 
    ''' el apellido materno del alumno
    ''' </summary>
    ''' <value>is a String</value>
    Public WriteOnly Property MotheSurName() As String
        Set(ByVal value As String)
            wpMotheSurName = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para darle valor a wpAlumnControlNumber que contiene
    ''' el número de control del alumno
    ''' </summary>
    ''' <value>is a integer</value>
    Public WriteOnly Property AlumnControlNumber() As UInteger
        Set(ByVal value As UInteger)
            wpAlumnControlNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para poner valor a wpGender que contiene el sexo del alumno
    ''' </summary>
    ''' <value>value must be 1 a 2 (is an small integer)
    ''' 1-Male
    ''' 2-Female</value>
    Public WriteOnly Property Gender() As Byte
        Set(ByVal value As Byte)
            ' Only 1 and 2 are accepted. Any other Byte throws and leaves the stored value
            ' unchanged.
            If value >= 1 And value <= 2 Then
                wpGender = value
            Else
                Throw New Exception("The value mus be Between 1 AND 2, 1-Male, 2-Female")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para otorgarle valor a wpEmail que contiene el 
    ''' correo electrónico del alumno
    ''' </summary>
    ''' <value>is a string</value>
    Public WriteOnly Property Email() As String
        Set(ByVal value As String)
            wpEmail = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para darle valor a wpTelephone, que contiene el teléfono
    ''' del alumno.
    ''' </summary>
    ''' <value>Is a string</value>
    Public WriteOnly Property Telephone() As String
        Set(ByVal value As String)
            wpTelephone = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para darle valor a wpCellphone que contiene 
    ''' el teléfono móvil del alumno
    ''' </summary>
    ''' <value>Is a String</value>
    Public WriteOnly Property Cellphone() As String
        Set(ByVal value As String)
            wpCellphone = value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad para darle valor a wpOutOfUse y determintar si el valor está
    ''' activo o no. Si wpOuOfUse es true significa que el valor ya está en desuso
    ''' </summary>
    ''' <value>Is a boolean</value>
    Public WriteOnly Property OutOfUse() As Boolean
        Set(ByVal value As Boolean)
            wpOutOfUse = value
        End Set
    End Property

#End Region

#Region " Interface Methods "
    ''' <summary>
    ''' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the underlying list.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsStudent
        Get
            Return CType(MyBase.List.Item(index), clsStudent)
        End Get
        Set(ByVal Value As clsStudent)
            MyBase.List.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the index at which the student was placed.
    ''' </summary>
    Public Function Add(ByVal value As clsStudent) As Integer
        Return MyBase.List.Add(value)
    End Function

    Public Function indexof(ByVal value As clsStudent) As Integer
        Return MyBase.List.IndexOf(value)
    End Function

    Public Sub Remove(ByVal value As clsStudent)
        MyBase.List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsStudent) As Boolean
        Return MyBase.List.Contains(Value)
    End Function

#Region " Data Validation Methods "
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The type is compared by identity, so a class derived from clsStudent is rejected. The
        ' name string must resolve through Type.GetType from this assembly; if it resolves to
        ' Nothing, every insert throws.
        If value.GetType IsNot System.Type.GetType("GarneTo.clsStudent") Then
            Throw New ArgumentException("Value must be of type clsStudent.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType IsNot System.Type.GetType("GarneTo.clsStudent") Then
            Throw New ArgumentException("Value must be of type clsStudent.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType IsNot System.Type.GetType("GarneTo.clsStudent") Then
            Throw New ArgumentException("newValue must be of type clsStudent.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        ' CollectionBase calls OnValidate before OnInsert, OnSet and OnRemove, so this is the
        ' first check on every value. Adding Nothing fails here with a NullReferenceException,
        ' because GetType is called on it.
        If Not value.GetType Is System.Type.GetType("GarneTo.clsStudent") Then
            Throw New ArgumentException("value must be of type clsStudent.")
        End If
    End Sub
#End Region

#End Region

#Region " Constructor "
    Public Sub New()
        wpIdStudent = 0
        wpName = ""
        wpFatherSurName = ""
        wpMotheSurName = ""
        wpAlumnControlNumber = 0
        wpGender = 0
        wpEmail = ""
        wpTelephone = ""
        wpCellphone = ""
        ' OutOfUse starts True, so LoadBy(_OutOfUse:=True) returns only retired students unless
        ' OutOfUse is set first. Gender starts at 0, a value the Gender setter can never assign
        ' again, so an unset _Gender filter matches only rows stored with 0.
        wpOutOfUse = True
    End Sub
#End Region

#Region " Load Params "

    ''' <summary>
    ''' Llena la coleccion de Alumnos que no están suspendidos. 
    ''' </summary>
    Public Sub Load()
        Dim OleDbCn As New OleDb.OleDbConnection(clsGeneral.ConnectionString) ' crea la conexión
        Dim OleDbCmd As New OleDbCommand(wpSelectQry, OleDbCn)  'crea el objeto que envia
        'la consulta 

        OleDbCmd.CommandType = CommandType.Text

        Try
            OleDbCn.Open()
            Dim OleDbrdr As OleDb.OleDbDataReader = OleDbCmd.ExecuteReader

            Do While OleDbrdr.Read
                Dim tmpStudent As New clsStudent

                tmpStudent.Id = OleDbrdr("idStudent")
                tmpStudent.Name = IIf(IsDBNull(OleDbrdr("Name")), "", OleDbrdr("Name"))
                tmpStudent.FatherSurname = IIf(IsDBNull(OleDbrdr("FatherSurname")), "", OleDbrdr("FatherSurname"))
                tmpStudent.MotherSurname = IIf(IsDBNull(OleDbrdr("MotherSurname")), "", OleDbrdr("MotherSurname"))
                tmpStudent.AlumnControlNumber = IIf(IsDBNull(OleDbrdr("AlumnControlNumber")), 0, OleDbrdr("AlumnControlNumber"))
                ' A null Gender becomes 1, which the Gender setter documents as male, so the value
                ' stays inside the 1 to 2 range. IIf evaluates both branches, so the column is
                ' read twice, but the null check still decides which result is kept.
                tmpStudent.Gender = IIf(IsDBNull(OleDbrdr("Gender")), CByte(1), OleDbrdr("Gender"))
                tmpStudent.Email = IIf(IsDBNull(OleDbrdr("Email")), "", OleDbrdr("Email"))
                tmpStudent.Telephone = IIf(IsDBNull(OleDbrdr("Telephone")), "", OleDbrdr("Telephone"))
                tmpStudent.Cellphone = IIf(IsDBNull(OleDbrdr("Cellphone")), "", OleDbrdr("Cellphone"))
                ' Load's query already excludes retired rows, so Load always yields False here. A
                ' null also becomes False, meaning active.
                tmpStudent.OutOfUse = IIf(IsDBNull(OleDbrdr("OutOfUse")), False, OleDbrdr("OutOfUse"))
                ' Rows are appended to whatever the collection already holds, here and in LoadBy
                ' and LoadStudentsForAClass. Calling Load twice lists every student twice.
                Me.Add(tmpStudent)
                tmpStudent = Nothing

            Loop
            OleDbrdr = Nothing
            OleDbCmd.Dispose()
            OleDbCn.Close()
            OleDbCn.Dispose()
            OleDbCn = Nothing

        Catch ex As Exception
            OleDbCmd.Dispose()
            ' Open may have failed, so Close runs only when the connection actually opened.
            ' Dispose runs either way.
            If OleDbCn.State = ConnectionState.Open Then
                OleDbCn.Close()
            End If
            OleDbCn.Dispose()
            OleDbCn = Nothing
            ' The original exception is kept as InnerException, and the method name is added to
            ' the front of the message.
            Throw New Exception("clsStudentsCol.Load: " & ex.Message.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Llena la colección con los alumnos que cumplen con las condiciones
    ''' elegidas. 
    ''' </summary>
    ''' <param name="_IdStudent">Debe ser True si se va a tomar en 
    ''' cuenta para la selección</param>
    ''' <param name="_Name">Debe ser True si la Propiedad Name se va 
    ''' a tomar en cuenta para la selección</param>
    ''' <param name="_FatherSurName">Debe ser True si la Propiedad 
    ''' FatherSurName se va a tomar en cuenta para la selección</param>
    ''' <param name="_MotherSurName">Debe ser True si la Propiedad 
    ''' MotherSurName se va a tomar en cuenta para la selección</param>
    ''' <param name="_AlumnControlNumber">Debe ser True si la Propiedad 
    ''' AlumnControlNumber se va a tomar en cuenta para la selección</param>
    ''' <param name="_Gender">Debe ser True si la Propiedad 
    ''' Gender se va a tomar en cuenta para la selección</param>
    ''' <param name="_Email">Debe ser True si la Propiedad 
    ''' Email se va a tomar en cuenta para la selección</param>
    ''' <param name="_Telephone">Debe ser True si la Propiedad 
    ''' Telephone se va a tomar en cuenta para la selección</param>
    ''' <param name="_CellPhone">Debe ser True si la Propiedad 
    ''' CellPhone se va a tomar en cuenta para la selección</param>
    ''' <param name="_OutOfUse">Debe ser True si la Propiedad 
    ''' OutOfUse se va a tomar en cuenta para la selección</param>
    Public Sub LoadBy(Optional ByVal _IdStudent As Boolean = False, _
                                Optional ByVal _Name As Boolean = False, _
                                Optional ByVal _FatherSurName As Boolean = False, _
                                Optional ByVal _MotherSurName As Boolean = False, _
                                Optional ByVal _AlumnControlNumber As Boolean = False, _
                                Optional ByVal _Gender As Boolean = False, _
                                Optional ByVal _Email As Boolean = False, _
                                Optional ByVal _Telephone As Boolean = False, _
                                Optional ByVal _CellPhone As Boolean = False, _
                                Optional ByVal _OutOfUse As Boolean = False)
        ' The always-true condition lets every chosen filter begin with AND. With no flags the
        ' query has no filter at all, so retired students are included, and because wpSelectBy has
        ' no ORDER BY, rows come in whatever order Access returns. Example: Name set to "O'Neil"
        ' with _Name:=True gives " 1 = 1  AND [Name] LIKE '%O''Neil%'".
        Dim WhereClause As String = " 1 = 1 "

        ' Numeric fields are written without quotes, and their UInteger and Byte types keep the
        ' text to digits.
        If _IdStudent Then : WhereClause &= " AND [IdStudent] = " & wpIdStudent
        End If
        ' Doubling apostrophes keeps a quote in the value from ending the SQL string literal. Name
        ' and both surnames match as substrings through LIKE '%...%', while Email and the phone
        ' numbers need an exact match. An empty wpName gives '%%', which matches every non-null
        ' name.
        If _Name Then : WhereClause &= " AND [Name] LIKE '%" & wpName.Replace("'", "''") & "%'"
        End If
        If _FatherSurName Then : WhereClause &= " AND [FatherSurName] LIKE '%" & wpFatherSurName.Replace("'", "''") & "%'"
        End If
        If _MotherSurName Then : WhereClause &= " AND [MotherSurName] LIKE '%" & wpMotheSurName.Replace("'", "''") & "%'"
        End If
        If _AlumnControlNumber Then : WhereClause &= " AND [AlumnControlNumber] = " & wpAlumnControlNumber
        End If
        If _Gender Then : WhereClause &= " AND [Gender] = " & wpGender
        End If
        If _Email Then : WhereClause &= " AND [Email] = '" & wpEmail.Replace("'", "''") & "'"
        End If
        If _Telephone Then : WhereClause &= " AND [Telephone] = '" & wpTelephone.Replace("'", "''") & "'"
        End If
        If _CellPhone Then : WhereClause &= " AND [CellPhone] = '" & wpCellphone.Replace("'", "''") & "'"
        End If
        ' Only this flag looks at OutOfUse. Without it, LoadBy returns active and retired students
        ' alike, unlike Load.
        If _OutOfUse Then : WhereClause &= " AND [OutOfUse] = " & IIf(wpOutOfUse, "TRUE", "FALSE")
        End If

        Dim _Sql As String = wpSelectBy

        ' The conditions are passed as the format argument, so braces inside a search value are
        ' copied as they are and not read as placeholders.
        _Sql = String.Format(_Sql, WhereClause)

        Dim OleDbCn As New OleDb.OleDbConnection(clsGeneral.ConnectionString) ' crea la conexión
        Dim OleDbCmd As New OleDbCommand(_Sql, OleDbCn)  'crea el objeto que envia
        'la consulta 
        OleDbCmd.CommandType = CommandType.Text

        Try
            OleDbCn.Open()
            Dim OleDbrdr As OleDb.OleDbDataReader = OleDbCmd.ExecuteReader

            Do While OleDbrdr.Read
                Dim tmpStudent As New clsStudent

                tmpStudent.Id = OleDbrdr("idStudent")
                tmpStudent.Name = IIf(IsDBNull(OleDbrdr("Name")), "", OleDbrdr("Name"))
                tmpStudent.FatherSurname = IIf(IsDBNull(OleDbrdr("FatherSurname")), "", OleDbrdr("FatherSurname"))
                tmpStudent.MotherSurname = IIf(IsDBNull(OleDbrdr("MotherSurname")), "", OleDbrdr("MotherSurname"))
                tmpStudent.AlumnControlNumber = IIf(IsDBNull(OleDbrdr("AlumnControlNumber")), 0, OleDbrdr("AlumnControlNumber"))
                tmpStudent.Gender = IIf(IsDBNull(OleDbrdr("Gender")), CByte(1), OleDbrdr("Gender"))
                tmpStudent.Email = IIf(IsDBNull(OleDbrdr("Email")), "", OleDbrdr("Email"))
                tmpStudent.Telephone = IIf(IsDBNull(OleDbrdr("Telephone")), "", OleDbrdr("Telephone"))
                tmpStudent.Cellphone = IIf(IsDBNull(OleDbrdr("Cellphone")), "", OleDbrdr("Cellphone"))
                tmpStudent.OutOfUse = IIf(IsDBNull(OleDbrdr("OutOfUse")), False, OleDbrdr("OutOfUse"))

                Me.Add(tmpStudent)

                tmpStudent = Nothing

            Loop
            OleDbrdr = Nothing
            OleDbCmd.Dispose()
            OleDbCn.Close()
            OleDbCn.Dispose()
            OleDbCn = Nothing


        Catch ex As Exception
            OleDbCmd.Dispose()
            If OleDbCn.State = ConnectionState.Open Then
                OleDbCn.Close()
            End If
            OleDbCn.Dispose()
            OleDbCn = Nothing
            Throw New Exception("clsStudentsCol.Load: " & ex.Message.ToString, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rellena la colección con los alumnos que pertenecen a una 
    ''' clase. 
    ''' </summary>
    ''' <param name="IdClass">Es el identificador de la clase de la cual
    ''' se desea obtener los alumnos</param>
    Public Sub LoadStudentsForAClass(ByVal IdClass As UInteger)
        Dim _Sql As String = wpSelectStudentsClass
        ' IdClass is a UInteger, so it enters the SQL as bare digits; for example, 42 gives
        ' "CS.[idClass] = 42".
        _Sql = String.Format(_Sql, IdClass)

        Dim OleDbCn As New OleDb.OleDbConnection(clsGeneral.ConnectionString) ' crea la conexión
        Dim OleDbCmd As New OleDbCommand(_Sql, OleDbCn)  'crea el objeto que envia
        'la consulta 
        Try

            OleDbCn.Open()
            OleDbCmd.CommandType = CommandType.Text
            Dim OleDbrdr As OleDb.OleDbDataReader = OleDbCmd.ExecuteReader

            Do While (OleDbrdr.Read)
                Dim tmpStudent As New clsStudent

                tmpStudent.Id = OleDbrdr("idStudent")
                tmpStudent.Name = IIf(IsDBNull(OleDbrdr("Name")), "", OleDbrdr("Name"))
                tmpStudent.FatherSurname = IIf(IsDBNull(OleDbrdr("FatherSurname")), "", OleDbrdr("FatherSurname"))
                tmpStudent.MotherSurname = IIf(IsDBNull(OleDbrdr("MotherSurname")), "", OleDbrdr("MotherSurname"))
                tmpStudent.AlumnControlNumber = IIf(IsDBNull(OleDbrdr("AlumnControlNumber")), 0, OleDbrdr("AlumnControlNumber"))
                tmpStudent.Gender = IIf(IsDBNull(OleDbrdr("Gender")), CByte(1), OleDbrdr("Gender"))
                tmpStudent.Email = IIf(IsDBNull(OleDbrdr("Email")), "", OleDbrdr("Email"))
                tmpStudent.Telephone = IIf(IsDBNull(OleDbrdr("Telephone")), "", OleDbrdr("Telephone"))
                tmpStudent.Cellphone = IIf(IsDBNull(OleDbrdr("Cellphone")), "", OleDbrdr("Cellphone"))
                tmpStudent.OutOfUse = IIf(IsDBNull(OleDbrdr("OutOfUse")), False, OleDbrdr("OutOfUse"))

                Me.Add(tmpStudent)

                tmpStudent = Nothing

            Loop

            OleDbrdr = Nothing

            OleDbCmd.Dispose()
            If OleDbCn.State = ConnectionState.Open Then
                OleDbCn.Close()
            End If
            OleDbCn.Dispose()
            OleDbCn = Nothing


        Catch ex As Exception
            OleDbCmd.Dispose()
            If OleDbCn.State = ConnectionState.Open Then
                OleDbCn.Close()
            End If
            OleDbCn.Dispose()
            OleDbCn = Nothing
            Throw New Exception("clsStudentsCol.LoadStudentsForAClass: " & ex.Message.ToString, _
                                              ex)

        End Try

    End Sub

#End Region

End Class
