' Stand-in for the DirectX library dx_lib32, which can't be had here. It holds only the types and
' members that the game calls, written from those calls, and draws with System.Drawing on the
' program's own window. This file: the types the calls pass.

Public Structure GFX_Rect
    Public X As Integer
    Public Y As Integer
    Public Width As Integer
    Public Height As Integer
End Structure

Public Structure GFX_Info
    Public Width As Integer
    Public Height As Integer
End Structure

Public Structure Mouse_Data
    Public X As Integer
    Public Y As Integer
    Public Left_Button As Boolean
End Structure

Public Enum Text_Align
    Align_Center
    Align_Left
    Align_Right
End Enum

Public Enum Blit_Alpha
    Blendop_Color
End Enum

Public Enum Blit_Mirror
    Mirror_None
End Enum

Public Enum Blit_Filter
    Filter_None
End Enum

Public Enum Key_Const
    KEY_ESCAPE = System.Windows.Forms.Keys.Escape
End Enum
