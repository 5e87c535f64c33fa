' Replacement for the InputSimulatorStandard package, which NuGet does not serve here: only the
' members that ucImdbBrowser calls. The keys are sent for real through user32's SendInput, so it
' works on Windows only.
Imports System.Runtime.InteropServices
Imports InputSimulatorStandard.Native

Namespace Native
    ''' <summary>
    ''' Windows virtual-key codes.
    ''' </summary>
    Public Enum VirtualKeyCode As UShort
        [RETURN] = &HD
        CONTROL = &H11
        VK_F = &H46
    End Enum
End Namespace

Public Class InputSimulator
    Public ReadOnly Property Keyboard As New KeyboardSimulator
End Class

Public Class KeyboardSimulator

    Private Const INPUT_KEYBOARD As UInteger = 1
    Private Const KEYEVENTF_KEYUP As UInteger = 2
    Private Const KEYEVENTF_UNICODE As UInteger = 4

    <StructLayout(LayoutKind.Sequential)>
    Private Structure INPUT
        Public Type As UInteger
        Public Keyboard As KEYBDINPUT
    End Structure

    ''' <summary>
    ''' Padded to the size of the INPUT union, whose largest member is MOUSEINPUT.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure KEYBDINPUT
        Public Vk As UShort
        Public Scan As UShort
        Public Flags As UInteger
        Public Time As UInteger
        Public ExtraInfo As IntPtr
        Public Padding1 As UInteger
        Public Padding2 As UInteger
    End Structure

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SendInput(count As UInteger, inputs As INPUT(), size As Integer) As UInteger
    End Function

    Private Shared Function Key(vk As UShort, scan As UShort, flags As UInteger) As INPUT
        Return New INPUT With {.Type = INPUT_KEYBOARD,
         .Keyboard = New KEYBDINPUT With {.Vk = vk, .Scan = scan, .Flags = flags}}
    End Function

    Private Shared Sub Send(ParamArray inputs As INPUT())
        SendInput(CUInt(inputs.Length), inputs, Marshal.SizeOf(GetType(INPUT)))
    End Sub

    Public Sub ModifiedKeyStroke(modifier As VirtualKeyCode, keyCode As VirtualKeyCode)
        Send(Key(modifier, 0, 0), Key(keyCode, 0, 0),
             Key(keyCode, 0, KEYEVENTF_KEYUP), Key(modifier, 0, KEYEVENTF_KEYUP))
    End Sub

    Public Sub TextEntry(text As String)
        For Each c In text
            Send(Key(0, AscW(c), KEYEVENTF_UNICODE), Key(0, AscW(c), KEYEVENTF_UNICODE Or KEYEVENTF_KEYUP))
        Next
    End Sub

    Public Sub KeyPress(keyCode As VirtualKeyCode)
        Send(Key(keyCode, 0, 0), Key(keyCode, 0, KEYEVENTF_KEYUP))
    End Sub

End Class
