''' <summary>
''' Registers the main form's seven system-wide hot keys and removes them again. LoadHotKeys turns a
''' per-key name into a global atom, uses the atom as the hot key ID and registers the key on the
''' form's handle. The IDs stay in module fields, so CloseHotKeys, given the same form, can
''' unregister each one and delete its atom. Presses reach that window as WM_HOTKEY messages
''' carrying the ID.
''' </summary>
Module mHotKeys

    '************************************************
    '*****global hot keys of the main form
    '*****play - shift f8
    '*****re/play - shift f7
    '*****ff - shift f9
    '*****ctl f7, ctl f9, shift f10, shift f11
    '************************************************

    Public Const WM_HOTKEY As Integer = &H312
    ''' <summary>
    ''' These are bit flags for fsModifiers; they combine with Or, for example MOD_CONTROL Or
    ''' MOD_SHIFT = 6.
    ''' </summary>
    Public Const MOD_ALT As Integer = &H1
    Public Const MOD_CONTROL As Integer = &H2
    Public Const MOD_SHIFT As Integer = &H4
    Public Const MOD_WIN As Integer = &H8

    'hotkey IDs

    Public hotkeyID_PS, hotkeyID_RR, hotkeyID_FF, hotkeyID_RX, hotkeyID_FX, hotkeyID_CP, hotkeyID_PA As Short

    Public Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Keys) As Integer
    Public Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Integer) As Integer


    ''' <summary>
    ''' Returns the existing atom for a string and adds one reference to it, or creates the atom;
    ''' GlobalDeleteAtom removes one reference.
    ''' </summary>
    Public Declare Function GlobalAddAtom Lib "kernel32" Alias "GlobalAddAtomA" (ByVal lpString As String) As Short
    Public Declare Function GlobalDeleteAtom Lib "kernel32" (ByVal nAtom As Short) As Short


    Public Sub LoadHotKeys(ByVal pForm As Form)

        Dim i As Integer
        Dim s As String
        Dim sTmp As String

        'shift f8
        i = pForm.GetHashCode
        ' The form's hash code ties the name to this form object, and the two-letter tag keeps all
        ' seven names, and so the IDs, distinct; with a hash of 1234 this gives GlobalHotKey_PS
        ' 1234.
        sTmp = "GlobalHotKey_PS "
        s = sTmp & i.ToString
        hotkeyID_PS = GlobalAddAtom(s)
        ' The key belongs to pForm.Handle, so CloseHotKeys must get the same form while its handle
        ' still exists.
        RegisterHotKey(pForm.Handle, hotkeyID_PS, MOD_SHIFT, Keys.F8)

        'shift f7
        i = pForm.GetHashCode
        sTmp = "GlobalHotKey_RR "
        s = sTmp & i.ToString
        hotkeyID_RR = GlobalAddAtom(s)
        RegisterHotKey(pForm.Handle, hotkeyID_RR, MOD_SHIFT, Keys.F7)

        'shift f9
        i = pForm.GetHashCode
        sTmp = "GlobalHotKey_FF "
        s = sTmp & i.ToString
        hotkeyID_FF = GlobalAddAtom(s)
        RegisterHotKey(pForm.Handle, hotkeyID_FF, MOD_SHIFT, Keys.F9)

        'ctl f7
        i = pForm.GetHashCode
        sTmp = "GlobalHotKey_RX "
        s = sTmp & i.ToString
        hotkeyID_RX = GlobalAddAtom(s)
        RegisterHotKey(pForm.Handle, hotkeyID_RX, MOD_CONTROL, Keys.F7)

        'ctl f9
        i = pForm.GetHashCode
        sTmp = "GlobalHotKey_FX "
        s = sTmp & i.ToString
        hotkeyID_FX = GlobalAddAtom(s)
        RegisterHotKey(pForm.Handle, hotkeyID_FX, MOD_CONTROL, Keys.F9)

        'shift f10
        i = pForm.GetHashCode
        sTmp = "GlobalHotKey_CP "
        s = sTmp & i.ToString
        hotkeyID_CP = GlobalAddAtom(s)
        RegisterHotKey(pForm.Handle, hotkeyID_CP, MOD_SHIFT, Keys.F10)

        'shift f11
        i = pForm.GetHashCode
        sTmp = "GlobalHotKey_PA "
        s = sTmp & i.ToString
        hotkeyID_PA = GlobalAddAtom(s)
        RegisterHotKey(pForm.Handle, hotkeyID_PA, MOD_SHIFT, Keys.F11)

    End Sub

    Public Sub CloseHotKeys(ByVal pForm As Form)

        ' Unregistering comes before deleting the atom because the atom number is the ID being
        ' released.
        UnregisterHotKey(pForm.Handle, hotkeyID_PS)
        GlobalDeleteAtom(hotkeyID_PS)

        UnregisterHotKey(pForm.Handle, hotkeyID_RR)
        GlobalDeleteAtom(hotkeyID_RR)

        UnregisterHotKey(pForm.Handle, hotkeyID_FF)
        GlobalDeleteAtom(hotkeyID_FF)

        UnregisterHotKey(pForm.Handle, hotkeyID_FX)
        GlobalDeleteAtom(hotkeyID_FX)

        UnregisterHotKey(pForm.Handle, hotkeyID_RX)
        GlobalDeleteAtom(hotkeyID_RX)

        UnregisterHotKey(pForm.Handle, hotkeyID_CP)
        GlobalDeleteAtom(hotkeyID_CP)

        UnregisterHotKey(pForm.Handle, hotkeyID_PA)
        GlobalDeleteAtom(hotkeyID_PA)

    End Sub

End Module
