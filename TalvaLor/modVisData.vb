' Keeps the program's shared database state in module-level globals and provides routines that
' load, save and act on it. LoadRegistrySettings fills the timeouts, data type, database name,
' ODBC connection parts and recordset type from the per-user settings store through
' GetRegistryString. SaveRegistrySettings writes the same keys back, plus ViewMode, and pushes the
' login timeout to the shared DAO engine. GetODBCConnectParts overwrites the ODBC globals from a
' connect string. CloseCurrentDB prompts about unsaved changes when gbDBChanged is set, then
' resets the open-database globals, and reports failures through ShowError, which formats the
' current Err state.
Imports DAO


Module modVisData

    Public gnodDBNode As System.Windows.Forms.TreeNode
    Public gnodDBNode2 As System.Windows.Forms.TreeNode
    Public gwsMainWS As DAO.Workspace
    ''' <summary>
    ''' Open database; CloseCurrentDB treats Nothing as nothing to close and sets it back to Nothing
    ''' after closing.
    ''' </summary>
    Public gdbCurrentDB As DAO.Database
    ''' <summary>
    ''' Reset to 0 by CloseCurrentDB together with gbTransPending, gsDBName and gnReadOnly.
    ''' </summary>
    Public gbDBOpenFlag As Integer
    Public gPropObject As Object
    Public gDataCtlObj As Object
    Public gtdfTableDef As DAO.TableDef
    Public gnFormType As Integer
    ''' <summary>
    ''' LoadRegistrySettings assigns only gnRS_TABLE, gnRS_DYNASET, gnRS_SNAPSHOT or gnRS_PASSTHRU
    ''' here, and otherwise leaves the current value.
    ''' </summary>
    Public gnRSType As Integer
    ''' <summary>
    ''' Loaded and saved as the DataType setting.
    ''' </summary>
    Public gsDataType As String
    Public gsDBName As String
    ''' <summary>
    ''' The ODBC fields are filled from settings by LoadRegistrySettings or from a connect string by
    ''' GetODBCConnectParts, and SaveRegistrySettings writes them all back, the password through
    ''' fMySQL.ProtectPassword.
    ''' </summary>
    Public gsODBCDatasource As String
    Public gsODBCDatabase As String
    Public gsODBCUserName As String
    Public gsODBCPassword As String
    Public gsODBCDriver As String
    Public gsODBCServer As String
    Public gsTblName As String
    ''' <summary>
    ''' Seconds; with no stored setting the defaults are 5 for the query timeout and 20 for the
    ''' login timeout, and Val turns a non-numeric stored value into 0.
    ''' </summary>
    Public glQueryTimeout As Integer
    Public glLoginTimeout As Integer
    Public gsTableDynaFilter As String
    Public gnReadOnly As Integer
    Public gnDataType As gnDataTypes

    ''' <summary>
    ''' gbDBChanged makes CloseCurrentDB ask about committing or rolling back an open database
    ''' before closing it; gbTransPending is cleared on every close that goes ahead.
    ''' </summary>
    Public gbDBChanged As Boolean = False
    Public gbTransPending As Boolean = False

    ''' <summary>
    ''' Codes for gnDataType; gnDT_NONE (-1) stands apart from the zero-based codes of the actual
    ''' formats.
    ''' </summary>
    Public Enum gnDataTypes As Integer
        gnDT_NONE = -1
        gnDT_MSACCESS = 0
        gnDT_DBASEIV = 1
        gnDT_DBASEIII = 2
        gnDT_FOXPRO26 = 3
        gnDT_FOXPRO25 = 4
        gnDT_FOXPRO20 = 5
        gnDT_PARADOX4X = 6
        gnDT_PARADOX3X = 7
        gnDT_BTRIEVE = 8
        gnDT_EXCEL50 = 9
        gnDT_EXCEL40 = 10
        gnDT_EXCEL30 = 11
        gnDT_TEXTFILE = 12
        gnDT_SQLDB = 13
    End Enum


    ' Data Type Constants:
    Public Const gsDBASEIII As String = "Dbase III;"
    ''' <summary>
    ''' Each string has the shape of a DAO Connect prefix, a product name followed by a semicolon,
    ''' so further connect options can follow it.
    ''' </summary>
    Public Const gsDBASEIV As String = "Dbase IV;"
    Public Const gsDBASE5 As String = "Dbase 5.0;"
    Public Const gsFOXPRO20 As String = "FoxPro 2.0;"
    Public Const gsFOXPRO25 As String = "FoxPro 2.5;"
    Public Const gsFOXPRO26 As String = "FoxPro 2.6;"
    Public Const gsFOXPRO30 As String = "FoxPro 3.0;"
    Public Const gsPARADOX3X As String = "Paradox 3.X;"
    Public Const gsPARADOX4X As String = "Paradox 4.X;"
    Public Const gsPARADOX5X As String = "Paradox 5.X;"
    Public Const gsBTRIEVE As String = "Btrieve;"
    Public Const gsEXCEL30 As String = "Excel 3.0;"
    Public Const gsEXCEL40 As String = "Excel 4.0;"
    Public Const gsEXCEL50 As String = "Excel 5.0;"
    Public Const gsTEXTFILES As String = "Text;"
    Public Const gsSQLDB As String = "ODBC;"

    'Form Constants
    Public Const APPNAME = "FTConstructExtract"
    Public Const gsDEFAULT_DRIVER As String = "SQL Server"

    ' General Constants:
    Public Const gnEOF_ERR As Short = 626
    Public Const gnFTBLS As Short = 0
    Public Const gnFFLDS As Short = 1
    Public Const gnFINDX As Short = 2

    ' Constants for how many rows to display in Data Grid:
    Public Const gnMAX_GRID_ROWS As Short = 31999

    ' Maximum amount of characters to put into Text Controls (otherwise OLE)
    Public Const gnMAX_MEMO_SIZE As Short = 20000
    Public Const gnGETCHUNK_CUTOFF As Short = 50

    ' Constants for Form Display Types:
    Public Const gnFORM_DATACTL As Short = 0
    Public Const gnFORM_NODATACTL As Short = 1
    Public Const gnFORM_DATAGRID As Short = 2

    ''' <summary>
    ''' LoadRegistrySettings accepts exactly these four values from the RecordsetType setting; 8 is
    ''' not contiguous with 0 to 2, so the explicit Case list cannot be replaced by a range check.
    ''' </summary>
    Public Const gnRS_TABLE As Integer = 0
    Public Const gnRS_DYNASET As Integer = 1
    Public Const gnRS_SNAPSHOT As Integer = 2
    Public Const gnRS_PASSTHRU As Integer = 8

    Public Const gnCTLARRAYHEIGHT As Integer = 340
    Public Const gnSCREEN As Integer = 0
    Public Const gnMDIFORM As Integer = 1

    Public Const TABLE_STR As String = "Table"
    Public Const ATTACHED_STR As String = "Attached"
    Public Const QUERY_STR As String = "Query"
    Public Const FIELD_STR As String = "Field"
    Public Const FIELDS_STR As String = "Fields"
    Public Const INDEX_STR As String = "Index"
    Public Const INDEXES_STR As String = "Indexes"
    Public Const PROPERTY_STR As String = "Property"
    Public Const PROPERTIES_STR As String = "Properties"

    ''' <summary>
    ''' Used with APPNAME as the application and section names for every GetSetting and SaveSetting
    ''' call here, so changing either makes previously stored settings unreachable.
    ''' </summary>
    Public Const APP_CATEGORY As String = "MELSAVIAConstruct2CSV"

    'generic messages
    Private Const MSG1 As String = "Execute Commit or Rollback First."
    Private Const MSG2 As String = "Closing Recordsets"
    Private Const MSG3 As String = "Table already exists, delete it?"
    Private Const MSG4 As String = "Enter New Table Name:"
    Private Const MSG5 As String = "Ready"
    Private Const MSG6 As String = ", please wait..."
    Private Const MSG7 As String = "Refreshing Table List"
    Private Const MSG8 As String = "Number: "
    Private Const MSG9 As String = "Display the Data Access Errors Collection?"
    Private Const MSG10 As String = "Can't Open a Table Object on an Attached Table, Use Dynaset?"
    Private Const MSG11 As String = "Opening Attached Table as Dynaset"
    Private Const MSG12 As String = "Opening Attached Table as Snapshot"
    Private Const MSG13 As String = "Opening Full Table"
    Private Const MSG14 As String = "Opening Single Table Dynaset"
    Private Const MSG15 As String = "Opening Single Table Snapshot"
    Private Const MSG16 As String = "Opening PassThru Snapshot"
    Private Const MSG17 As String = "Is this a SQLPassThrough Query?"
    Private Const MSG18 As String = "Enter Connect property value:"
    Private Const MSG19 As String = "Can't Open a Table Object from a QueryDef, Use Dynaset?"
    Private Const MSG20 As String = "Opening Query Snapshot"
    Private Const MSG21 As String = "Opening Query Dynaset"
    Private Const MSG22 As String = "SQL Statement"
    Private Const MSG23 As String = "Execute "
    Private Const MSG24 As String = " Query?"
    Private Const MSG25 As String = "Executing Query"
    Private Const MSG26 As String = "  [Not Updatable]"
    Private Const MSG27 As String = "Table already exists, Delete it?"
    Private Const MSG28 As String = "QueryDef already exists, Delete it?"
    Private Const MSG29 As String = "Enter Value for Parameter:"
    Private Const MSG30 As String = "There are no current data access errors!"
    Private Const MSG31 As String = "Can't show Errors at this time!"
    Private Const MSG32 As String = "Data has been changed, Commit it?"
    Private Const MSG33 As String = "RollBack All changes?"
    Private Const MSG34 As String = "Can't Close with Transactions Pending!"
    Private Const MSG35 As String = "You must Close First!"

    'DB Utility Messages
    Private Const MSG36 As String = "Open Microsoft Access Database"
    Private Const MSG37 As String = "Open Dbase Database"
    Private Const MSG38 As String = "Open FoxPro Database"
    Private Const MSG39 As String = "Open Paradox Database"
    Private Const MSG40 As String = "Open Excel File"
    Private Const MSG41 As String = "Open Btrieve Database"
    Private Const MSG42 As String = "Open Text Database"
    Private Const MSG43 As String = "Opening Database"
    Private Const MSG44 As String = "NOTE: Use of Attached Tables is the Recommended Method"
    Private Const MSG45 As String = "Repairing "
    Private Const MSG46 As String = "Attempt to Repair it?"
    Private Const MSG47 As String = "Enter Directory Name for New ISAM Database:"
    Private Const MSG48 As String = "Select Microsoft Access Database to Compact"
    Private Const MSG49 As String = "Microsoft Access MDBs (*.mdb)|*.mdb"
    Private Const MSG50 As String = "|All Files (*.*)|*.*"
    Private Const MSG51 As String = "Select Microsoft Access Database to Compact to"
    Private Const MSG52 As String = "Encrypt Compacted Database?"
    Private Const MSG53 As String = "Compacting "
    Private Const MSG54 As String = "Open Newly Compacted Database?"
    Private Const MSG55 As String = "Select Microsoft Access Database to Create"
    Private Const MSG56 As String = "Exporting Table: "
    Private Const MSG57 As String = "Export "
    Private Const MSG58 As String = "in "
    Private Const MSG59 As String = "Creating Indexes:"
    Private Const MSG60 As String = "Successfully Exported:"
    Private Const MSG61 As String = "Successfully Exported SQL Statement."
    Private Const MSG62 As String = "Table already exists - overwrite?"
    Private Const MSG63 As String = "Importing Table: "
    Private Const MSG64 As String = "Successfully Imported:"
    Private Const MSG65 As String = "Invalid Directory Name!"

    'API Constants and declares
    Private Declare Function LoadLibraryEx Lib "kernel32" Alias "LoadLibraryExA" (ByVal lpLibFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Function LoadStringA Lib "user32" (ByVal hInstance As Integer, ByVal wID As Integer, ByVal lpBuffer As String, ByVal nBufferMax As Integer) As Integer
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer

    Public Const LOAD_LIBRARY_AS_DATAFILE As Integer = 2
    Public Const LOCALE_SLANGUAGE As Integer = &H2
    Public Const LOCALE_SABBREVLANGNAME As Integer = &H3

    Private m_lcid As Integer
    Private m_sHelpFile As String

    ''' <summary>
    ''' Reads key vsItem with APP_CATEGORY as the application and APPNAME as the section, and
    ''' returns vsDefault when the key is absent.
    ''' </summary>
    Function GetRegistryString(ByVal vsItem As String, ByVal vsDefault As String) As String
        GetRegistryString = GetSetting(modVisData.APP_CATEGORY, APPNAME, vsItem, vsDefault)
    End Function

    Public Sub ShowError()
        ' Restores the cursor and clears the status text, then DoEvents lets the form repaint
        ' before the modal box blocks.
        Cursor.Current = System.Windows.Forms.Cursors.Default
        fParent.paStatusLabel.Text = Nothing
        System.Windows.Forms.Application.DoEvents()
        ' Builds the text from Err.Description and Err.Number, so it must run while Err still
        ' holds the failure, as in CloseCurrentDB's DB_ERR handler; after Err.Clear it would
        ' report number 0.
        Dim s As String = "The following Error occurred:" + vbCrLf + vbCrLf
        s = s & Err.Description & vbCrLf
        s = s & MSG8 & Err.Number
        Beep()
        msgBox.Box(s, "Error", msgBox.BtnOK, msgBox.IdInformation)
    End Sub

    ''' <summary>
    ''' Meant to run before the globals are used, since it overwrites each of them from stored
    ''' settings or their defaults.
    ''' </summary>
    Public Sub LoadRegistrySettings()
        Dim lsTemp As String

        ' A read that fails is skipped and its global keeps its previous value, so one bad setting
        ' does not stop the rest from loading.
        On Error Resume Next
        glQueryTimeout = Val(GetRegistryString("QueryTimeout", "5"))
        glLoginTimeout = Val(GetRegistryString("LoginTimeout", "20"))
        gsDataType = GetRegistryString("DataType", "")
        gsDBName = GetRegistryString("DatabaseName", "")
        gsODBCDatasource = GetRegistryString("ODBCDatasource", "")
        gsODBCDatabase = GetRegistryString("ODBCDatabase", "")
        gsODBCUserName = GetRegistryString("ODBCUserName", "")
        ' The stored value passes through fMySQL.UnprotectPassword; SaveRegistrySettings writes
        ' this key through fMySQL.ProtectPassword, so the two calls must stay paired.
        gsODBCPassword = fMySQL.UnprotectPassword(GetRegistryString("ODBCPassword", ""))
        gsODBCDriver = GetRegistryString("ODBCDriver", "")
        gsODBCServer = GetRegistryString("ODBCServer", "")

        ' A missing key yields 0 and so gnRS_TABLE; a stored 3, or any value other than 0, 1, 2
        ' and 8, matches no Case and leaves gnRSType unchanged.
        lsTemp = GetRegistryString("RecordsetType", 0)
        Select Case Val(lsTemp)
            Case gnRS_TABLE : gnRSType = gnRS_TABLE
            Case gnRS_DYNASET : gnRSType = gnRS_DYNASET
            Case gnRS_SNAPSHOT : gnRSType = gnRS_SNAPSHOT
            Case gnRS_PASSTHRU : gnRSType = gnRS_PASSTHRU
        End Select
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub SaveRegistrySettings()
        ' A failed write skips only that key and the remaining keys are still saved.
        On Error Resume Next
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "DataType", gsDataType)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "DatabaseName", gsDBName)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ODBCDatasource", gsODBCDatasource)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ODBCDatabase", gsODBCDatabase)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ODBCUserName", gsODBCUserName)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ODBCPassword", fMySQL.ProtectPassword(gsODBCPassword))
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ODBCDriver", gsODBCDriver)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ODBCServer", gsODBCServer)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "QueryTimeout", glQueryTimeout)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "LoginTimeout", glLoginTimeout)
        ' Also applies the login timeout to the shared engine, so the new value takes effect
        ' without reloading settings.
        DAODBEngine_definst.LoginTimeout = glLoginTimeout
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "ViewMode", gnFormType)
        SaveSetting(modVisData.APP_CATEGORY, APPNAME, "RecordsetType", gnRSType)
    End Sub

    ' Parse ODBC Connect string and set public stuff:
    Sub GetODBCConnectParts(ByRef rsConnect As String)
        ' Walks the string one character at a time, collecting into lsBuf until a semicolon or the
        ' position just past the end. It then splits lsBuf at its first '=' and assigns the value
        ' to the global named by the key. Unknown keys and segments without '=' are dropped, and
        ' globals whose keys are absent keep their old values.
        Dim lnPos As Short, lsBuf As String

        On Error Resume Next
        ' A string with no '=' anywhere, such as a bare "ODBC;", changes nothing.
        If InStr(rsConnect, "=") = 0 Then Exit Sub
        ' Running to Len + 1 acts as a terminator for the last segment, which has no trailing
        ' semicolon, so that segment is still parsed.
        For lnPos = 1 To Len(rsConnect) + 1
            If Mid(rsConnect, lnPos, 1) = ";" Or lnPos = Len(rsConnect) + 1 Then
                If Len(lsBuf) > 0 And InStr(lsBuf, "=") > 0 Then
                    ' For "ODBC;DSN=Sales;UID=u1;PWD=p=q", the "ODBC" segment has no '=' and is
                    ' skipped, "DSN=Sales" sets gsODBCDatasource to "Sales", and "PWD=p=q" splits
                    ' at its first '=', so gsODBCPassword becomes "p=q"; a value containing ';'
                    ' would be cut at that semicolon.
                    Select Case Mid(lsBuf, 1, InStr(1, lsBuf, "=") - 1)
                        ' The length Len(lsBuf) is more than what remains, so Mid returns
                        ' everything after the '='.
                        Case "DSN" : gsODBCDatasource = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        ' DATABASE and DBQ both feed gsODBCDatabase, so whichever appears later in
                        ' the string wins.
                        Case "DATABASE" : gsODBCDatabase = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        Case "DBQ" : gsODBCDatabase = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        Case "UID" : gsODBCUserName = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        Case "PWD" : gsODBCPassword = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        Case "Driver" : gsODBCDriver = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        Case "Server" : gsODBCServer = Mid(lsBuf, InStr(1, lsBuf, "=") + 1, Len(lsBuf))
                        Case Else
                    End Select
                End If
                ' Empties the buffer for the next segment; Nothing concatenates as an empty
                ' string.
                lsBuf = Nothing
            Else
                lsBuf = lsBuf & Mid(rsConnect, lnPos, 1)
            End If
        Next lnPos
    End Sub

    ' Closes the current DB, if changed, ask to save:
    Public Sub CloseCurrentDB()
        ' Yes to the first prompt, or to the rollback prompt, only clears gbDBChanged and goes on
        ' to close; No to both shows MSG34 and exits with the database still open and every global
        ' untouched.
        Dim lnStatus As Short

        On Error GoTo DB_ERR
        ' With no database open the prompts are skipped, but the globals are still reset below.
        If gdbCurrentDB Is Nothing Then GoTo DONE_DBCLOSE
        If gbDBChanged Then
            lnStatus = msgBox.Box(MSG32, "Error", msgBox.BtnYes + msgBox.BtnNo, msgBox.IdQuestion)
            If lnStatus = msgBox.AnsYes Then
                gbDBChanged = False
            Else
                lnStatus = msgBox.Box(MSG33, "Error", msgBox.BtnYes + msgBox.BtnNo, msgBox.IdQuestion)
                If lnStatus = msgBox.AnsYes Then
                    gbDBChanged = False
                Else
                    Beep()
                    ' Exit Sub here skips DONE_DBCLOSE, so a refused close leaves gdbCurrentDB
                    ' open.
                    lnStatus = msgBox.Box(MSG34, MSG35, 0, 0)
                    Exit Sub
                End If
            End If
        End If

' The globals are reset before the close is attempted; gsDBName becomes empty, so a
' SaveRegistrySettings call after this stores an empty DatabaseName.
DONE_DBCLOSE:
        gbDBOpenFlag = 0
        gbTransPending = False
        gsDBName = vbNullString
        gnReadOnly = 0
        ' Errors from Close, including calling it on Nothing when no database was open, are
        ' swallowed and cleared so they never reach ShowError, and the handler is then restored.
        On Error Resume Next
        gdbCurrentDB.Close()
        If Err.Number Then Err.Clear()
        On Error GoTo DB_ERR
        ' Setting it to Nothing lets the next call's Is Nothing check skip the prompts.
        gdbCurrentDB = Nothing

        ' Keeps normal completion from falling into the DB_ERR handler.
        Exit Sub
DB_ERR:
        ShowError()
    End Sub

End Module
