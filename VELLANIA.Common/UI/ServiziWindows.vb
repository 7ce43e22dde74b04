' Hosts a .NET control inside a form window of the SAP client by reparenting its Win32 handle.
' Incorpora finds the client process, first as the parent of the current process through a
' Toolhelp snapshot and otherwise by scanning every process for the main window title. It then
' walks the children of the main window to collect MDI client windows, walks each of those to map
' child window handles to their captions, and picks the one whose caption equals the form title.
' The shared MdiHandles and Childs collections carry results between these steps and are rebuilt
' on each call, so the enumerations must run in that order.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace UI

    ''' <summary>
    ''' Implementa i servizi legati a interfaccia utente e form.
    ''' </summary>
    Public Class ServiziWindows

        ''' <summary>
        ''' Window style bit that makes a window leave the areas of its child windows out when it
        ''' paints; ChangeStyle sets it on the host window.
        ''' </summary>
        Private Const WS_CLIPCHILDREN As Integer = &H2000000
        ''' <summary>
        ''' Index passed to GetWindowLong and SetWindowLong to read or write the window style.
        ''' </summary>
        Private Const GWL_STYLE As Integer = (-16)

#Region " embed Form in SAP "

        ''' <summary>
        ''' Incorpora un controllo .NET All'interno di una form standard del client.
        ''' </summary>
        ''' <param name="netControl">Controllo .NET da incorporare.</param>
        ''' <param name="b1ClientMainTitle">Titolo della finestra SAP Host.</param>
        Public Shared Sub Incorpora(ByVal B1Form As SAPbouiCOM.Form, ByVal netControl As Control, ByVal b1ClientMainTitle As String)

            ' Fills Childs with every window below the MDI clients of the client, keyed by handle
            ' with its caption; the process lookup throws first if no process matches the title.
            GetFinestreFiglie(TrovaProcessoSAP(b1ClientMainTitle).MainWindowHandle)
            Dim hnd As IntPtr
            ' Childs yields KeyValuePair structures, so when no caption matches, FirstOrDefault
            ' returns a default pair whose Key is IntPtr.Zero and the nullable still has a value;
            ' the zero check below is what catches that case. When several windows share the
            ' title, the first one enumerated is used.
            Dim I As KeyValuePair(Of IntPtr, String)? = Childs.Where(Function(k) k.Value = B1Form.Title).FirstOrDefault
            If (Not I.HasValue) OrElse I.Value.Key = IntPtr.Zero Then
                Throw New ApplicationException("Form utente non trovata.")
            End If
            hnd = I.Value.Key
            ' Reparents the .NET control under the found form window so it moves with it; the host
            ' then gets WS_CLIPCHILDREN so its own painting leaves the control's area alone.
            SetParent(netControl.Handle, hnd)
            ChangeStyle(hnd)

        End Sub

        Private Sub Resize()
        End Sub

        ''' <summary>
        ''' Prefers the parent of the current process, which matches when the client launched this
        ''' process, and falls back to the first process anywhere whose main window title equals
        ''' clientMainTitle; throws ApplicationException when neither matches.
        ''' </summary>
        Private Shared Function TrovaProcessoSAP(ByVal clientMainTitle As String) As Process
            Dim p As Process
            p = FindParentProcess()
            If p IsNot Nothing AndAlso p.MainWindowTitle = clientMainTitle Then
                Return p
            Else
                p = Nothing
                ' Returns on the first title match, so with two clients showing the same title the
                ' one listed first by the system wins.
                For Each P1 As Process In Diagnostics.Process.GetProcesses
                    If P1.MainWindowTitle = clientMainTitle Then
                        Return P1
                    End If
                Next
            End If
            If p Is Nothing Then Throw New ApplicationException("Impossibile trovare il processo di SAP.")
            Return p
        End Function

        ''' <summary>
        ''' Order matters: WindowEnumProc refills MdiHandles during this EnumChildWindows call, and
        ''' GetChildHandles then reads that list to rebuild Childs.
        ''' </summary>
        Private Shared Sub GetFinestreFiglie(ByVal b1MainWindowHandle As IntPtr)
            MdiHandles.Clear()
            Dim dlg As New WindowEnumDelegate(AddressOf WindowEnumProc)
            EnumChildWindows(b1MainWindowHandle, dlg, 0)
            GetChildHandles()
        End Sub

        ''' <summary>
        ''' ORs in WS_CLIPCHILDREN only when the bit is missing, leaving every other style bit as it
        ''' was.
        ''' </summary>
        Private Shared Sub ChangeStyle(ByVal window As IntPtr)
            Dim s As UInt32 = GetWindowLong(window, GWL_STYLE)
            If (s And WS_CLIPCHILDREN) = 0 Then
                SetWindowLong(window, GWL_STYLE, s Or WS_CLIPCHILDREN)
            End If
        End Sub

        ''' <summary>
        ''' Win32 rectangle in pixel coordinates; Width and Height are differences, so Left 10 and
        ''' Right 110 give a Width of 100.
        ''' </summary>
        Private Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
            'Il costruttore consente di impostare
            'rapidamente i valori della struttura.
            Public Sub New(ByVal left_ As Integer, ByVal top_ As Integer, ByVal right_ As Integer, ByVal bottom_ As Integer)
                Left = left_
                Top = top_
                Right = right_
                Bottom = bottom_
            End Sub

            Public ReadOnly Property Width() As Integer
                Get
                    Return Right - Left
                End Get
            End Property

            Public ReadOnly Property Height() As Integer
                Get
                    Return Bottom - Top
                End Get
            End Property
        End Structure

        Private Declare Function GetClientRect Lib "user32.dll" ( _
       ByVal hWnd As IntPtr, _
       ByVal lpRect As RECT) As Long
        Private Declare Function GetWindowRect Lib "user32.dll" ( _
       ByVal hWnd As IntPtr, _
       ByVal lpRect As RECT) As Long

        'raggruppa le finestre
        Private Declare Function SetParent Lib "user32.dll" ( _
        ByVal hWndChild As IntPtr, _
        ByVal hWndNewParent As IntPtr) As IntPtr

        'GetWindowLong: recupera informazioni su una finestra
        Private Declare Function GetWindowLong Lib "user32.dll" ( _
        ByVal hWnd As IntPtr, _
        ByVal nIndex As Integer) As UInt32

        'SetWindowLong: cambia le informazioni riguardanti una finestra
        Private Declare Function SetWindowLong Lib "user32.dll" ( _
        ByVal hWnd As IntPtr, _
        ByVal nIndex As Integer, _
        ByVal dwNewLong As IntPtr) As UInt32

        'Trova processi
        Private Declare Function CreateToolhelp32Snapshot Lib "KERNEL32.dll" (ByVal flags As UInt32, ByVal processid As UInt32) As Integer
        'Enumera tutti i processi
        Private Declare Function Process32Next Lib "KERNEL32.DLL" (ByVal handle As Integer, ByRef pe As ProcessEntry32) As Integer
        'Chiude elenco processi
        Private Declare Function CloseHandle Lib "KERNEL32.DLL" (ByVal handle As Integer) As Integer
        'Restituisce la classe di una certa finestra
        Protected Declare Sub GetClassName Lib "User32.Dll" (ByVal h As Integer, ByVal s As StringBuilder, ByVal nMaxCount As Integer)
        'Enumera figlie x lista
        Protected Declare Function EnumChildWindows Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal del As WindowEnumDelegate, ByVal lParam As Integer) As Integer
        Protected Declare Function GetWindowTextLength Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer
        Protected Declare Function GetWindowText Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
        ''' <summary>
        ''' Handles of windows whose class is TMMDIClientClass; filled by WindowEnumProc and read by
        ''' GetChildHandles.
        ''' </summary>
        Shared MdiHandles As IList(Of System.IntPtr) = New List(Of IntPtr)()

        'Struttura processo
        Private Structure ProcessEntry32
            ''' <summary>
            ''' Fields follow the Toolhelp PROCESSENTRY32 layout in order; FindParentProcess reads
            ''' th32ProcessID and th32ParentProcessID from each entry.
            ''' </summary>
            Public dwSize As UInt32
            Public cntUsage As UInt32
            Public th32ProcessID As UInt32
            Public th32DefaultHeapID As IntPtr
            Public th32ModuleID As UInt32
            Public cntThreads As UInt32
            Public th32ParentProcessID As UInt32
            Public pcPriClassBase As Integer
            Public dwFlags As UInt32
            ''' <summary>
            ''' The exe name is marshalled as a fixed 260-character inline buffer, which keeps the
            ''' structure layout that Process32Next fills.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> _
            Public szExeFile As String
        End Structure

        ''' <summary>
        ''' Every window found below the MDI client windows, mapped from handle to caption;
        ''' Incorpora searches it by caption.
        ''' </summary>
        Shared Childs As New Dictionary(Of IntPtr, String)

        Public Delegate Function WindowEnumDelegate(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean

        ''' <summary>
        ''' Creates one callback on the first MDI handle and reuses it for each later
        ''' EnumChildWindows call. With no MDI handles, Childs stays empty and Incorpora throws.
        ''' </summary>
        Private Shared Sub GetChildHandles()
            Dim callback As WindowEnumDelegate = Nothing
            Childs.Clear()
            For Each H As IntPtr In MdiHandles
                If (callback Is Nothing) Then
                    callback = Function(hwnd As IntPtr, lParam As Integer) LambdaFix(hwnd, lParam)
                End If
                EnumChildWindows(H, callback, (0))
            Next
        End Sub

        ''' <summary>
        ''' Records the window with its caption and returns True so enumeration goes on;
        ''' Dictionary.Add throws if a handle already in Childs is met again in the same pass.
        ''' </summary>
        Private Shared Function LambdaFix(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
            Childs.Add(hwnd, GetText(hwnd))
            Return True
        End Function


        ''' <summary>
        ''' Reads the class name into a 50-character buffer and compares it with TMMDIClientClass
        ''' ignoring case; returns True in every case, so every child of the main window is visited.
        ''' </summary>
        Private Shared Function WindowEnumProc(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
            Dim s As New StringBuilder(50)
            GetClassName(hwnd.ToInt32, s, s.Capacity)

            If s.ToString.ToUpper = "TMMDIClientClass".ToUpper Then
                MdiHandles.Add(hwnd)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Asks for the caption length first and sizes the buffer one larger for the terminating
        ''' null, so a 6-character caption uses a capacity of 7; a length of 0 returns an empty
        ''' string without calling GetWindowText.
        ''' </summary>
        Private Shared Function GetText(ByVal hWnd As IntPtr) As String
            Dim length As Integer = GetWindowTextLength(hWnd)
            If length = 0 Then
                Return ""
            End If
            Dim strings As New StringBuilder(length + 1)
            GetWindowText(hWnd, strings, strings.Capacity)
            Return strings.ToString()
        End Function

        Private Declare Function GetLastError Lib "KERNEL32.dll" () As Integer
        Private Declare Function FormatMessage Lib "KERNEL32.dll" ( _
        ByVal dwFlags As Integer, _
        ByVal lpSource As IntPtr, _
        ByVal dwMessageId As Integer, _
        ByVal dwLanguageId As Integer, _
        ByVal lpBuffer As String, _
        ByVal nSize As Integer, _
        ByVal Arguments As Integer) _
        As Integer

        ''' <summary>
        ''' Walks a Toolhelp snapshot of processes (flag 2 is TH32CS_SNAPPROCESS) for the entry of
        ''' the current process and returns its parent, or Nothing when the walk ends without a
        ''' match. Any failure, including a parent that has already exited, is rethrown as
        ''' ApplicationException prefixed with the method name, and the Finally block closes the
        ''' snapshot handle whether the method returns or throws.
        ''' </summary>
        Private Shared Function FindParentProcess() As Process
            Dim processSnap As Integer = CreateToolhelp32Snapshot(2, 0)
            Try

                Dim pInfo As New ProcessEntry32
                ' Process32Next needs dwSize set to the size of the structure before the walk
                ' starts.
                pInfo.dwSize = 296
                Dim TypeId As Integer = Process.GetCurrentProcess.Id

                ' Process32Next returns 0 when no entries remain, which ends the loop.
                Do Until Process32Next(processSnap, pInfo) = 0
                    Dim pName As String = pInfo.szExeFile.ToString()
                    If TypeId = pInfo.th32ProcessID Then
                        ' Matches on process ID; the parent ID is converted to Integer for
                        ' GetProcessById, which throws if no process has that ID any more.
                        Return Process.GetProcessById(Convert.ToInt32(pInfo.th32ParentProcessID))
                    End If
                Loop
            Catch ex As Exception
                Throw New ApplicationException("FindParentProcess: " & ex.Message)
            Finally
                CloseHandle(processSnap)
            End Try

            Return Nothing
        End Function

#End Region


    End Class

End Namespace
