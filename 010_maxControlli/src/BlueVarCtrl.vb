' Maps a category name and a button flag to a short code by scanning a fixed table of ControlEntry
' records that is built once, when the module is first used. Find checks the entries in table
' order and returns the code of the first one whose name matches and whose enabled flag fits the
' button flag, or -1 if none does. The two "Image" entries differ only in that flag, so the flag
' chooses between codes 6 and 7.
Option Infer Off
Option Explicit On
Option Strict On

Public Module BlueVarCtrl
#Region "inner"
    ''' <summary>
    ''' Immutable row of the table; each property returns its constructor argument unchanged.
    ''' </summary>
    Private Class ControlEntry
        Public Sub New(name As String, code As Short, isMandatory As Boolean)
            m_name = name
            m_code = code
            m_isMandatory = isMandatory
            m_isEnabled = False
        End Sub

        ''' <summary>
        ''' The enabled flag arrives as text and goes through CBool, so "True" or "False" in any
        ''' letter case works, and text CBool cannot convert throws while the table is being built.
        ''' </summary>
        Public Sub New(name As String, code As Short, isMandatory As Boolean, isEnabled As String)
            m_name = name
            m_code = code
            m_isMandatory = isMandatory
            m_isEnabled = CBool(isEnabled)
        End Sub

        Private m_name As String
        Private m_code As Short
        Private m_isMandatory As Boolean
        Private m_isEnabled As Boolean

#Region " get "
        Public ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Code() As Short
            Get
                Return m_code
            End Get
        End Property

        Public ReadOnly Property IsMandatory() As Boolean
            Get
                Return m_isMandatory
            End Get
        End Property

        Public ReadOnly Property IsEnabled() As Boolean
            Get
                Return m_isEnabled
            End Get
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Order matters because Find returns the first match. The last four codes are read from
    ''' EmbeddedData.GetInt when the table is built, not written as literals.
    ''' </summary>
    Private entries() As ControlEntry =
            {
                New ControlEntry("Image", 6, True),
                New ControlEntry("Image", 7, True, CStr(True)),
                New ControlEntry(StringTable.fd(25134), 5, True),
                New ControlEntry(StringTable.fd(25136), 8, True),
                New ControlEntry(StringTable.fd(25146), 3, True),
                New ControlEntry(StringTable.fd(25549), 2, True),
                New ControlEntry(StringTable.fd(25552), 1, True),
                New ControlEntry(StringTable.fd(25572), 0, True),
                New ControlEntry(StringTable.fd(25588), 9, True),
                New ControlEntry(StringTable.fd(25599), CShort(EmbeddedData.GetInt(3)), False),
                New ControlEntry(StringTable.fd(25484), CShort(EmbeddedData.GetInt(21)), False),
                New ControlEntry(StringTable.fd(25495), CShort(EmbeddedData.GetInt(22)), False),
                New ControlEntry(StringTable.fd(25496), CShort(EmbeddedData.GetInt(23)), False)
            }

    ''' <summary>
    ''' CATEGORIA must equal Name exactly, letter case included. Only the exact lowercase "image"
    ''' selects enabled entries, and any other flag selects disabled ones. For example,
    ''' Find("Image", "image") returns 7, Find("Image", "") returns 6, and an unknown category
    ''' returns -1.
    ''' </summary>
    Public Function Find(CATEGORIA As String, INCDEC_BUTTON As String) As Short
        For x As Integer = 0 To entries.Length - 1
            If CATEGORIA = entries(x).Name Then
                If INCDEC_BUTTON = "image" Then
                    If entries(x).IsEnabled = True Then
                        Return entries(x).Code
                    End If
                Else
                    If entries(x).IsEnabled = False Then
                        Return entries(x).Code
                    End If
                End If
            End If
        Next
        Return -1
    End Function
#End Region
End Module
