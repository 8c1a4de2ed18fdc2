' Holds the program's shared global state and its record types. g_typDraftArray holds two DRAFT
' entries, each with a list of OWNER records. g_typKaisaiArray nests KAISAI, then RACE, then HORSE
' records. The remaining fields are module-wide integers, strings, flags and a Shift_JIS encoding
' that any code in the program can read or change.
Option Explicit On

Module Module1
    ''' <summary>
    ''' Bound 1 gives two elements, indices 0 and 1.
    ''' </summary>
    Public g_typDraftArray(1) As DRAFT
    ''' <summary>
    ''' Created once, when the module is first accessed, and then shared.
    ''' </summary>
    Public g_SJIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    Public g_lngSort As Integer
    Public g_lngFormat As Integer
    Public g_lngOrder As Integer
    Public g_lngOwnerName As Integer
    Public g_lngSpace As Integer
    Public g_lngOwnerSpace As Integer

    ''' <summary>
    ''' Declared without bounds, so it is Nothing until something ReDims it.
    ''' </summary>
    Public g_typKaisaiArray() As KAISAI
    Public g_typMalloc As MALLOC

    Public g_lngLoadCompleted As Integer

    Public g_strActionHeader As String
    Public g_strShutsubaAction As String

    Public g_bolPick As Boolean
    Public g_bolStop As Boolean

    ''' <summary>
    ''' Field order and 32-bit Integer sizes follow the Win32 WINDOWPLACEMENT layout, so reordering
    ''' fields would break any use with that API.
    ''' </summary>
    Public Structure WINDOWPLACEMENT
        Public Length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public rcNormalPosition As RECT
    End Structure
    Public Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Public Structure DRAFT
        Public bolChecked As Boolean
        Public strListPath As String
        Public lngEntryCounter As Integer
        Public strEntryText As String
        Public lngOwnerNameMax As Integer
        ''' <summary>
        ''' Copying a DRAFT copies only this array reference, so both copies share the same OWNER
        ''' elements.
        ''' </summary>
        Public typOwnerArray() As OWNER
    End Structure
    Public Structure OWNER
        Public strHorseName As String
        Public strOwnerName As String
    End Structure

    Public Structure MALLOC
        ''' <summary>
        ''' VBFixedArray does not allocate, so bolOwner stays Nothing until Initialize runs. ReDim
        ''' bolOwner(1) then gives two elements, the same length as g_typDraftArray.
        ''' </summary>
        <VBFixedArray(1)> Public bolOwner() As Boolean
        Public Sub Initialize()
            ReDim bolOwner(1)
        End Sub
        Public bolKaisai As Boolean
        Public bolRace As Boolean
        Public bolHorse As Boolean
    End Structure

    Public Structure KAISAI
        Public strKaisaiName As String
        Public strCourseName As String
        Public strDate As String
        Public datDate As Date
        Public strAction As String
        Public strAction2 As String
        Public lngOrder As Integer
        Public typRaceArray() As RACE
    End Structure
    Public Structure RACE
        Public lngRaceNumber As Integer
        Public strStartTime As String
        Public strRaceName As String
        Public strCourseKind As String
        Public strDistance As String
        Public lngHorseNumber As Integer
        Public typHorseArray() As HORSE
    End Structure
    Public Structure HORSE
        Public strHorseName As String
        Public strJockeyName As String
    End Structure


End Module
