''' <summary>
''' Collects visible, non-minimized top-level windows through the user32 EnumWindows callback, then
''' reports where a window sits in that collected list, looked up by handle or by title.
''' getWindowList must run and return True first. It clears the shared WindowList, lets
''' EnumWindowProc fill it with "handle, title" strings, then parses them into VisibleWindows, which
''' both GetZorder overloads search.
''' </summary>
Module modEnumWindows
	Private errMessage As String

	''' <summary>
	''' A window's edges in screen coordinates, as GetWindowRect fills them.
	''' </summary>
	Public Structure RECT
		Dim Left As Integer
		Dim Top As Integer
		Dim Right As Integer
		Dim Bottom As Integer
	End Structure

	Friend Structure strucWindowInfo
		Dim hWnd As IntPtr
		Dim Title As String
	End Structure

	Public Declare Function EnumWindows Lib "user32" Alias "EnumWindows" (ByVal lpEnumFunc As MyDelegateCallBack, ByVal lParam As Integer) As Integer
	Public Declare Auto Function GetWindowText Lib "user32" Alias "GetWindowText" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
	Public Declare Function IsWindowVisible Lib "user32" Alias "IsWindowVisible" (ByVal hwnd As IntPtr) As Boolean
	Public Declare Function IsIconic Lib "user32" Alias "IsIconic" (ByVal hwnd As IntPtr) As Boolean
	Public Declare Function GetWindowRect Lib "user32" Alias "GetWindowRect" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
	Public Delegate Function MyDelegateCallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
	Dim WindowList As New Collections.ArrayList
	Friend VisibleWindows() As strucWindowInfo

	Private Function EnumWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
		Dim sbTitle As System.Text.StringBuilder
		sbTitle = New System.Text.StringBuilder(255)
		Try
			If IsWindowVisible(CType(hwnd, IntPtr)) = True And IsIconic(CType(hwnd, IntPtr)) = False Then
				GetWindowText(CType(hwnd, IntPtr), sbTitle, 255)
				' The title is split off at the first comma, so commas inside it survive: "1234,
				' My, App" parses to handle 1234 and title "My, App".
				WindowList.Add(hwnd & ", " & sbTitle.ToString)
			End If
		Catch ex As Exception
			errMessage = ex.Message
			' Returning False ends the enumeration early; getWindowList still returns True with
			' whatever was collected.
			Return False
		End Try
		Return True
	End Function

	Public Function getWindowList(Optional ByRef errorMessage As String = "") As Boolean
		'The module user must check the function return before using variable visibleWindows
		Dim r, c As Integer
		Dim CB As MyDelegateCallBack
		Dim E As Exception
		WindowList.Clear()
		Try
			' CB keeps the delegate referenced for the whole EnumWindows call, which runs the
			' callback synchronously.
			CB = New MyDelegateCallBack(AddressOf EnumWindowProc)
			EnumWindows(CB, 0)
		Catch E
			getWindowList = False
			errorMessage = E.Message
			Exit Function
		End Try
		' With no windows collected this makes an empty array.
		ReDim VisibleWindows(WindowList.Count - 1)
		For c = 0 To WindowList.Count - 1
			r = InStr(CStr(WindowList(c)), ",")
			VisibleWindows(c).hWnd = CType(Val(Mid$(CStr(WindowList(c)), 1, r - 1)), IntPtr)
			VisibleWindows(c).Title = Trim(Mid$(CStr(WindowList(c)), r + 1))
		Next
		getWindowList = True
	End Function

	Friend Function GetZorder(ByVal hWnd As IntPtr, ByRef z As Integer) As Boolean
		Dim c As Integer
		' The result is the position in enumeration order, and the first match wins. z is -1 when
		' nothing matches, and VisibleWindows must already be filled or reading Length fails.
		For c = 0 To VisibleWindows.Length - 1
			If VisibleWindows(c).hWnd = hWnd Then
				z = c
				Return True
			End If
		Next
		z = -1
		Return False
	End Function
	Friend Function GetZorder(ByVal strTitle As String, ByRef z As Integer) As Boolean
		Dim c As Integer
		For c = 0 To VisibleWindows.Length - 1
			If VisibleWindows(c).Title = strTitle Then
				z = c
				Return True
			End If
		Next
		z = -1
		Return False
	End Function

End Module
