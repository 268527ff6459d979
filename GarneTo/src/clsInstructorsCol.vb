' Reads instructor rows from the tblInstructor table through OLE DB and keeps them as a typed list
' of clsInstructor objects. Load fetches every row whose OutOfUse flag is FALSE. LoadBy fetches
' the same columns but adds a filter. The filter values come from the write-only properties, which
' must be set first, and the Boolean arguments choose which of them apply. Both methods append one
' clsInstructor per row through Add. The CollectionBase hooks at the end check that every object
' stored in the list is exactly a clsInstructor.
Imports System
Imports System.Data
Imports System.Collections
Imports System.Data.OleDb
Imports System.Exception


''' <summary>
''' Stores its items in the inner List of CollectionBase. The typed members below are thin wrappers
''' over that list, and every insert, set or remove passes through the overridden hooks.
''' </summary>
Public Class clsInstructorsCol
    Inherits CollectionBase

    ''' <summary>
    ''' Used by Load. It has no filter except OutOfUse, so every instructor still in use is
    ''' returned, with the same fourteen columns that the mapping loops read.
    ''' </summary>
    Private wpSelectQry As String = " SELECT    [idInstructor] " & _
                                " ,         [Name] " & _
                                " ,         [FatherSurname] " & _
                                " ,         [MotherSurname] " & _
                                " ,         [Prefix] " & _
                                " ,         [Postfix] " & _
                                " ,         [Login] " & _
                                " ,         [Password] " & _
                                " ,         [RegistrationEmail] " & _
                                " ,         [ActivationCode] " & _
                                " ,         [SerialNumber] " & _
                                " ,         [Licence] " & _
                                " ,         [PasswordAdmin] " & _
                                " ,         [EmailInstructor] " & _
                                " FROM      tblInstructor " & _
                                " WHERE     [OutOfUse] = FALSE "

    ''' <summary>
    ''' Template for LoadBy. String.Format puts the built condition into {0}, and the OutOfUse test
    ''' is always ANDed after it. Rows marked out of use therefore never appear, whatever flags are
    ''' passed.
    ''' </summary>
    Private wpSelectQryBy As String = " SELECT    [idInstructor] " & _
                                " ,         [Name] " & _
                                " ,         [FatherSurname] " & _
                                " ,         [MotherSurname] " & _
                                " ,         [Prefix] " & _
                                " ,         [Postfix] " & _
                                " ,         [Login] " & _
                                " ,         [Password] " & _
                                " ,         [RegistrationEmail] " & _
                                " ,         [ActivationCode] " & _
                                " ,         [SerialNumber] " & _
                                " ,         [Licence] " & _
                                " ,         [PasswordAdmin] " & _
                                " ,         [EmailInstructor] " & _
                                " FROM      tblInstructor " & _
                                " WHERE     {0} " & _
                                " AND       [OutOfUse] = FALSE "


    ''' <summary>
    ''' This field and the write-only properties below only hold filter values for LoadBy; nothing
    ''' in this class reads them back. Strings default to an empty string and the id defaults to 0,
    ''' and those defaults are used whenever a flag is set without assigning the matching property.
    ''' </summary>
    Private wpId As UInteger = 0
    Public WriteOnly Property Id() As UInteger
        Set(ByVal value As UInteger)

            wpId = value

        End Set
    End Property

    Private wpName As String = ""
    Public WriteOnly Property Name() As String
        Set(ByVal value As String)

            wpName = value

        End Set
    End Property

    Private wpFatherSurname As String = ""
    Public WriteOnly Property FatherSurname() As String
        Set(ByVal value As String)

            wpFatherSurname = value

        End Set
    End Property

    Private wpMotherSurname As String = ""
    Public WriteOnly Property MotherSurname() As String
        Set(ByVal value As String)

            wpMotherSurname = value

        End Set
    End Property

    Private wpPrefix As String = ""
    Public WriteOnly Property Prefix() As String
        Set(ByVal value As String)

            wpPrefix = value

        End Set
    End Property

    Private wpPostfix As String = ""
    Public WriteOnly Property Postfix() As String
        Set(ByVal value As String)

            wpPostfix = value

        End Set
    End Property

    Private wpLogin As String = ""
    Public WriteOnly Property Login() As String
        Set(ByVal value As String)

            wpLogin = value

        End Set
    End Property

    Private wpPassword As String = ""
    Public WriteOnly Property Password() As String
        Set(ByVal value As String)

            wpPassword = value

        End Set
    End Property

    Private wpRegistrationEmail As String = ""
    Public WriteOnly Property RegistrationEmail() As String
        Set(ByVal value As String)

            wpRegistrationEmail = value

        End Set
    End Property


    Private wpActivationCode As String = ""
    Public WriteOnly Property ActivationCode() As String
        Set(ByVal value As String)

            wpActivationCode = value

        End Set
    End Property

    Private wpSerialNumber As String = ""
    Public WriteOnly Property SerialNumber() As String
        Set(ByVal value As String)

            wpSerialNumber = value

        End Set
    End Property

    Private wpLicence As String = ""
    Public WriteOnly Property Licence() As String
        Set(ByVal value As String)

            wpLicence = value

        End Set
    End Property

    Private wpPasswordAdmin As String = ""
    Public WriteOnly Property PasswordAdmin() As String
        Set(ByVal value As String)

            wpPasswordAdmin = value

        End Set
    End Property

    Private wpEmailInstructor As String = ""
    Public WriteOnly Property EmailInstructor() As String
        Set(ByVal value As String)

            wpEmailInstructor = value

        End Set
    End Property


    Public Sub New()

    End Sub


    ''' <summary>
    ''' Runs wpSelectQry on a new connection and appends a clsInstructor for each row. It does not
    ''' clear the collection first, so calling it twice without Clear leaves each instructor in the
    ''' list twice.
    ''' </summary>
    Public Sub Load()

        Dim wlConnection As New OleDb.OleDbConnection(clsGeneral.ConnectionString())

        Dim wlCommand As New OleDb.OleDbCommand(wpSelectQry, wlConnection)
        wlCommand.CommandType = System.Data.CommandType.Text

        Try
            wlConnection.Open()

            Dim wlDataReader As OleDb.OleDbDataReader
            wlDataReader = wlCommand.ExecuteReader()

            While wlDataReader.Read()

                Dim wlInstructor As New clsInstructor
                ' The id is read with no DBNull guard, so the key column is expected to be
                ' populated. The reader resolves the name IdInstructor against the selected
                ' [idInstructor] without regard to case.
                wlInstructor.Id = wlDataReader.Item("IdInstructor")
                ' IIf evaluates both branches before choosing. A NULL column becomes an empty
                ' string, so the string properties of a loaded instructor are never DBNull.
                wlInstructor.Name = IIf(IsDBNull(wlDataReader.Item("Name")) = True, "", wlDataReader.Item("Name"))
                wlInstructor.FatherSurname = IIf(IsDBNull(wlDataReader.Item("FatherSurname")) = True, "", wlDataReader.Item("FatherSurname"))
                wlInstructor.MotherSurname = IIf(IsDBNull(wlDataReader.Item("MotherSurname")) = True, "", wlDataReader.Item("MotherSurname"))
                wlInstructor.Prefix = IIf(IsDBNull(wlDataReader.Item("Prefix")) = True, "", wlDataReader.Item("Prefix"))
                wlInstructor.Postfix = IIf(IsDBNull(wlDataReader.Item("Postfix")) = True, "", wlDataReader.Item("Postfix"))
                wlInstructor.Login = IIf(IsDBNull(wlDataReader.Item("Login")) = True, "", wlDataReader.Item("Login"))
                wlInstructor.Password = IIf(IsDBNull(wlDataReader.Item("Password")) = True, "", wlDataReader.Item("Password"))
                wlInstructor.RegistrationEmail = IIf(IsDBNull(wlDataReader.Item("RegistrationEmail")) = True, "", wlDataReader.Item("RegistrationEmail"))
                wlInstructor.ActivationCode = IIf(IsDBNull(wlDataReader.Item("ActivationCode")) = True, "", wlDataReader.Item("ActivationCode"))
                wlInstructor.SerialNumber = IIf(IsDBNull(wlDataReader.Item("SerialNumber")) = True, "", wlDataReader.Item("SerialNumber"))
                wlInstructor.Licence = IIf(IsDBNull(wlDataReader.Item("Licence")) = True, "", wlDataReader.Item("Licence"))
                wlInstructor.PasswordAdmin = IIf(IsDBNull(wlDataReader.Item("PasswordAdmin")) = True, "", wlDataReader.Item("PasswordAdmin"))
                wlInstructor.EmailInstructor = IIf(IsDBNull(wlDataReader.Item("EmailInstructor")) = True, "", wlDataReader.Item("EmailInstructor"))

                ' Goes through the typed Add, so OnValidate and OnInsert check the object before
                ' it enters the list.
                Me.Add(wlInstructor)

                wlInstructor = Nothing
            End While

            wlDataReader = Nothing
            wlCommand.Dispose()

            wlConnection.Close()
            wlConnection.Dispose()
            wlConnection = Nothing

        Catch ex As Exception

            ' Cleanup on failure mirrors the success path. The connection is closed only if Open
            ' had succeeded, and it is disposed in either case before the error is raised again.
            wlCommand.Dispose()

            If wlConnection.State() = ConnectionState.Open Then

                wlConnection.Close()

            End If

            wlConnection.Dispose()
            wlConnection = Nothing

            ' Wraps the error with the method name as a prefix and keeps the original as
            ' InnerException, so callers still see the OLE DB detail.
            Throw New Exception("clsInstructorsCol.Load: " & ex.Message.ToString, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Each flag set to True adds one condition built from the matching stored property, and all
    ''' conditions are combined with AND. Name, FatherSurname, MotherSurname and EmailInstructor
    ''' match substrings through LIKE. The id is compared numerically, and every other field must
    ''' match exactly. With no flags set, the result is the same as Load. Like Load, it appends to
    ''' the existing contents.
    ''' </summary>
    Public Sub LoadBy(Optional ByVal _Id As Boolean = False, _
                    Optional ByVal _Name As Boolean = False, _
                    Optional ByVal _FatherSureName As Boolean = False, _
                    Optional ByVal _MotheSureName As Boolean = False, _
                    Optional ByVal _Prefix As Boolean = False, _
                    Optional ByVal _PosFix As Boolean = False, _
                    Optional ByVal _Login As Boolean = False, _
                    Optional ByVal _Password As Boolean = False, _
                    Optional ByVal _RegistrationEmail As Boolean = False, _
                    Optional ByVal _ActivationCode As Boolean = False, _
                    Optional ByVal _SerialNumber As Boolean = False, _
                    Optional ByVal _Licence As Boolean = False, _
                    Optional ByVal _PasswordAdmin As Boolean = False, _
                    Optional ByVal _EmailInstructor As Boolean = False)

        ' The always-true seed lets every optional clause begin with AND, whichever flags are set.
        ' With none set, the condition is just 1 = 1.
        Dim wlWhere As String = " 1 = 1 "
        Dim wlValues As New List(Of String)

        If _Id = True Then

            ' The id is placed in the SQL text instead of a parameter. It is a UInteger, so only
            ' digits can appear there, for example " AND IdInstructor = 42 ".
            wlWhere = wlWhere & " AND IdInstructor = " & wpId

        End If

        If _Name = True Then

            ' Wrapping the value in % turns LIKE into a contains test. For example, wpName "ann"
            ' gives the pattern "%ann%", which matches "Joanna". An empty wpName gives "%%", which
            ' matches any name that is not NULL.
            wlWhere = wlWhere & " AND Name LIKE ? "
            wlValues.Add("%" & wpName & "%")

        End If

        If _FatherSureName = True Then

            wlWhere = wlWhere & " AND FatherSurname LIKE ? "
            wlValues.Add("%" & wpFatherSurname & "%")

        End If

        If _MotheSureName = True Then

            wlWhere = wlWhere & " AND MotherSurname LIKE ? "
            wlValues.Add("%" & wpMotherSurname & "%")

        End If

        If _Prefix = True Then

            ' The fields from Prefix onward, except EmailInstructor, use equality, so case and
            ' surrounding spaces must match what is stored, as far as the database's own
            ' comparison rules require.
            wlWhere = wlWhere & " AND Prefix = ? "
            wlValues.Add(wpPrefix)

        End If

        If _PosFix = True Then

            wlWhere = wlWhere & " AND Postfix = ? "
            wlValues.Add(wpPostfix)

        End If

        If _Login = True Then

            wlWhere = wlWhere & " AND Login = ? "
            wlValues.Add(wpLogin)

        End If

        If _Password = True Then

            wlWhere = wlWhere & " AND Password = ? "
            wlValues.Add(wpPassword)

        End If

        If _RegistrationEmail = True Then

            wlWhere = wlWhere & " AND RegistrationEmail = ? "
            wlValues.Add(wpRegistrationEmail)

        End If

        If _ActivationCode = True Then

            wlWhere = wlWhere & " AND ActivationCode = ? "
            wlValues.Add(wpActivationCode)

        End If

        If _SerialNumber = True Then

            wlWhere = wlWhere & " AND SerialNumber = ? "
            wlValues.Add(wpSerialNumber)

        End If

        If _Licence = True Then

            wlWhere = wlWhere & " AND Licence = ? "
            wlValues.Add(wpLicence)

        End If

        If _PasswordAdmin = True Then

            wlWhere = wlWhere & " AND PasswordAdmin = ? "
            wlValues.Add(wpPasswordAdmin)

        End If

        If _EmailInstructor = True Then

            wlWhere = wlWhere & " AND EmailInstructor LIKE ? "
            wlValues.Add("%" & wpEmailInstructor & "%")

        End If


        ' The values in wlValues are not put into the text at this point. Only the condition
        ' containing ? placeholders is placed into {0}.
        Dim wlCMD As String

        wlCMD = wpSelectQryBy

        wlCMD = String.Format(wlCMD, wlWhere)

        Dim wlConnection As New OleDb.OleDbConnection(clsGeneral.ConnectionString())

        Dim wlCommand As New OleDb.OleDbCommand(wlCMD, wlConnection)
        wlCommand.CommandType = System.Data.CommandType.Text

        ' OLE DB binds ? placeholders by position, not by name. This works because values were
        ' added to wlValues in the same order as their clauses. For example, _Name and _Login with
        ' wpName "ann" and wpLogin "jdoe" give "Name LIKE ? AND Login = ?" with the parameters
        ' "%ann%" and then "jdoe".
        For Each wlValue As String In wlValues
            wlCommand.Parameters.AddWithValue("?", wlValue)
        Next

        Try
            wlConnection.Open()

            Dim wlDataReader As OleDb.OleDbDataReader
            wlDataReader = wlCommand.ExecuteReader()

            ' The row mapping is the same as in Load, so a column added to one loop has to be
            ' added to the other and to both SELECT templates.
            While wlDataReader.Read()

                Dim wlInstructor As New clsInstructor
                wlInstructor.Id = wlDataReader.Item("IdInstructor")
                wlInstructor.Name = IIf(IsDBNull(wlDataReader.Item("Name")) = True, "", wlDataReader.Item("Name"))
                wlInstructor.FatherSurname = IIf(IsDBNull(wlDataReader.Item("FatherSurname")) = True, "", wlDataReader.Item("FatherSurname"))
                wlInstructor.MotherSurname = IIf(IsDBNull(wlDataReader.Item("MotherSurname")) = True, "", wlDataReader.Item("MotherSurname"))
                wlInstructor.Prefix = IIf(IsDBNull(wlDataReader.Item("Prefix")) = True, "", wlDataReader.Item("Prefix"))
                wlInstructor.Postfix = IIf(IsDBNull(wlDataReader.Item("Postfix")) = True, "", wlDataReader.Item("Postfix"))
                wlInstructor.Login = IIf(IsDBNull(wlDataReader.Item("Login")) = True, "", wlDataReader.Item("Login"))
                wlInstructor.Password = IIf(IsDBNull(wlDataReader.Item("Password")) = True, "", wlDataReader.Item("Password"))
                wlInstructor.RegistrationEmail = IIf(IsDBNull(wlDataReader.Item("RegistrationEmail")) = True, "", wlDataReader.Item("RegistrationEmail"))
                wlInstructor.ActivationCode = IIf(IsDBNull(wlDataReader.Item("ActivationCode")) = True, "", wlDataReader.Item("ActivationCode"))
                wlInstructor.SerialNumber = IIf(IsDBNull(wlDataReader.Item("SerialNumber")) = True, "", wlDataReader.Item("SerialNumber"))
                wlInstructor.Licence = IIf(IsDBNull(wlDataReader.Item("Licence")) = True, "", wlDataReader.Item("Licence"))
                wlInstructor.PasswordAdmin = IIf(IsDBNull(wlDataReader.Item("PasswordAdmin")) = True, "", wlDataReader.Item("PasswordAdmin"))
                wlInstructor.EmailInstructor = IIf(IsDBNull(wlDataReader.Item("EmailInstructor")) = True, "", wlDataReader.Item("EmailInstructor"))

                Me.Add(wlInstructor)

                wlInstructor = Nothing

            End While

            wlDataReader = Nothing
            wlCommand.Dispose()

            wlConnection.Close()
            wlConnection.Dispose()
            wlConnection = Nothing

        Catch ex As Exception

            wlCommand.Dispose()

            If wlConnection.State() = ConnectionState.Open Then

                wlConnection.Close()

            End If

            wlConnection.Dispose()
            wlConnection = Nothing

            Throw New Exception("clsInstructorsCol.Load: " & ex.Message.ToString, ex)

        End Try


    End Sub

    ''' <summary>
    ''' A typed default indexer over the inner list, so instructors(i) returns a clsInstructor
    ''' without a cast. An index out of range raises the list's ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As clsInstructor
        Get
            Return CType(List(index), clsInstructor)
        End Get
        Set(ByVal value As clsInstructor)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the position at which the instructor was placed, which is the count before the call.
    ''' </summary>
    Public Function Add(ByVal value As clsInstructor) As Integer
        Return (List.Add(value))
    End Function

    Public Function indexof(ByVal value As clsInstructor) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Remove(ByVal value As clsInstructor)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal Value As clsInstructor) As Boolean
        Return List.Contains(Value)
    End Function

    ''' <summary>
    ''' Compares Type objects by identity, so only an exact clsInstructor passes. An instance of a
    ''' class derived from it is rejected as well.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If value.GetType() IsNot _
           Type.GetType("GarneTo.clsInstructor") Then
            Throw New ArgumentException("Value must be of type clsInstructor.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType() IsNot _
           Type.GetType("GarneTo.clsInstructor") Then
            Throw New ArgumentException("Value must be of type clsInstructor.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Checks only the incoming value; the value being replaced is not examined.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType() IsNot _
           Type.GetType("GarneTo.clsInstructor") Then
            Throw New ArgumentException("newValue must be of type clsInstructor.", "newValue")
        End If
    End Sub


    ''' <summary>
    ''' CollectionBase calls this before the insert, set and remove hooks, so each change is checked
    ''' twice against the same type.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType() IsNot _
           Type.GetType("GarneTo.clsInstructor") Then
            Throw New ArgumentException("value must be of type clsInstructor.")
        End If
    End Sub


End Class
