' Gives .NET code access to Core Foundation objects through P/Invoke into CoreFoundation.dll, for
' building and reading strings, numbers, booleans, dates, data, arrays and dictionaries. The three
' kCF properties find exported constants differently from the functions: they load the library,
' get the symbol's address and read the pointer stored there. StringToCFString and
' CFStringToString convert text both ways as UTF-16 little-endian, so one character of a CFString
' maps to two bytes. The private structures copy native layouts that are passed or returned by
' value.
Imports System.Runtime.InteropServices
Public Class CFConverter
	''' <summary>
	''' Two 32-bit fields back to back make 8 bytes. It is passed by value as the range argument of
	''' CFArrayGetValues and CFStringGetBytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Size:=8)> _
	Private Structure CFRange
		Public location As Integer
		Public length As Integer

		Public Sub New(ByVal location As Integer, ByVal length As Integer)
			Me.location = location
			Me.length = length
		End Sub
	End Structure

	''' <summary>
	''' The fields add up to the declared size: year at offset 0 (4 bytes), month, day, hour and
	''' minute at offsets 4 to 7, and the Double second at offset 8, already aligned, giving 16
	''' bytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Size:=16)> _
	Private Structure CFGregorianDate
		Public year As Integer
		Public month As Byte
		Public day As Byte
		Public hour As Byte
		Public minute As Byte
		Public second As Double
	End Structure

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Sub CFArrayAppendValue(ByVal cfArray As IntPtr, ByVal value As IntPtr)
	End Sub

	''' <summary>
	''' The key and value arrays go to native code as C arrays of pointers, so both need at least
	''' count entries. The two callback pointers choose how keys and values are retained and
	''' compared.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Function CFDictionaryCreate(ByVal allocator As IntPtr, <MarshalAs(UnmanagedType.LPArray)> ByVal ptrKeys As IntPtr(), <MarshalAs(UnmanagedType.LPArray)> ByVal ptrVal As IntPtr(), ByVal count As Integer, ByVal callbackKey As IntPtr, ByVal callbackValue As IntPtr) As IntPtr
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Function CFArrayCreateMutable(ByVal allocator As IntPtr, ByVal size As Integer, ByVal callback As IntPtr) As IntPtr
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Function CFDictionaryCreateMutable(ByVal allocator As IntPtr, ByVal size As Integer, ByVal callbackKey As IntPtr, ByVal callbackValue As IntPtr) As IntPtr
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Sub CFDictionaryAddValue(ByVal cfDict As IntPtr, ByVal key As IntPtr, ByVal value As IntPtr)
	End Sub

	''' <summary>
	''' CoreFoundation reads the second argument as a CFNumberType code, not as a byte count, and
	''' value as the number's bytes in that type (BitConverter.GetBytes of an Integer or a Double).
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Function CFNumberCreate(ByVal allocator As IntPtr, ByVal numberType As Integer, <MarshalAs(UnmanagedType.LPArray)> ByVal value As Byte()) As IntPtr
	End Function

	''' <summary>
	''' The returned time zone follows the Core Foundation Copy rule, so the caller owns one
	''' reference.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Function CFTimeZoneCopySystem() As IntPtr
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Private Shared Function CFGregorianDateGetAbsoluteTime(<MarshalAs(UnmanagedType.Struct)> ByVal dt As CFGregorianDate, ByVal timezone As IntPtr) As Double
	End Function

	''' <summary>
	''' Copies count bytes from buf into a new CFData, so buf can change afterwards without
	''' affecting it.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Friend Shared Function CFDataCreate(ByVal allocator As IntPtr, ByVal buf As Byte(), ByVal count As Integer) As IntPtr
	End Function

	''' <summary>
	''' GetProcAddress and LoadLibrary locate exported data symbols, not functions, for the kCF
	''' properties below.
	''' </summary>
	<DllImport("kernel32.dll", CallingConvention:=CallingConvention.StdCall, SetLastError:=True)> _
	Private Shared Function GetProcAddress(ByVal hModule As IntPtr, ByVal procName As String) As IntPtr
	End Function

	<DllImport("kernel32.dll", CallingConvention:=CallingConvention.StdCall, SetLastError:=True)> _
	Private Shared Function LoadLibrary(ByVal lpszLib As String) As IntPtr
	End Function

	''' <summary>
	''' GetProcAddress yields the address of the exported variable, and ReadIntPtr reads the object
	''' pointer stored there. Each read repeats the library load and lookup; nothing is cached.
	''' </summary>
	Friend Shared ReadOnly Property kCFBooleanTrue() As IntPtr
		Get
			Dim hModule As IntPtr = LoadLibrary("CoreFoundation.dll")
			Dim trueAddress As IntPtr = GetProcAddress(hModule, "kCFBooleanTrue")
			Return Marshal.ReadIntPtr(trueAddress)
		End Get
	End Property

	Friend Shared ReadOnly Property kCFBooleanFalse() As IntPtr
		Get
			Dim hModule As IntPtr = LoadLibrary("CoreFoundation.dll")
			Dim falseAddress As IntPtr = GetProcAddress(hModule, "kCFBooleanFalse")
			Return Marshal.ReadIntPtr(falseAddress)
		End Get
	End Property

	Friend Shared ReadOnly Property kCFAllocatorSystemDefault() As IntPtr
		Get
			Dim hModule As IntPtr = LoadLibrary("CoreFoundation.dll")
			Dim allocatorAddress As IntPtr = GetProcAddress(hModule, "kCFAllocatorSystemDefault")
			Return Marshal.ReadIntPtr(allocatorAddress)
		End Get
	End Property

	''' <summary>
	''' timetick is seconds relative to Core Foundation's absolute reference time, the same scale
	''' that CFDateGetAbsoluteTime returns.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDateCreate(ByVal allocator As IntPtr, ByVal timetick As Double) As IntPtr
	End Function

	''' <summary>
	''' The data argument is a CFData. The third argument, named count, receives the string
	''' encoding, which is how StringToCFString passes it.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFStringCreateFromExternalRepresentation(ByVal allocator As IntPtr, ByVal data As IntPtr, ByVal count As UInteger) As IntPtr
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFArrayGetCount(ByVal cfArray As IntPtr) As Integer
	End Function

	''' <summary>
	''' Writes range.length pointers starting at ret, so ret must point to memory for that many
	''' IntPtr values.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Private Shared Sub CFArrayGetValues(ByVal cfarray As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByVal range As CFRange, ByVal ret As IntPtr)
	End Sub

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDictionaryGetCount(ByVal cfDict As IntPtr) As Integer
	End Function

	''' <summary>
	''' Fills both arrays in step, with key i matching value i. Each array must already hold
	''' CFDictionaryGetCount entries.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Sub CFDictionaryGetKeysAndValues(ByVal cfDict As IntPtr, ByVal ptrKey As IntPtr(), ByVal ptrVal As IntPtr())
	End Sub
	''' <summary>
	''' The result is compared with the GetTypeID functions below to tell which kind of object a
	''' pointer refers to.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFGetTypeID(ByVal ptr As IntPtr) As Integer
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFStringGetLength(ByVal cfString As IntPtr) As Integer
	End Function

	''' <summary>
	''' Returns the number of characters converted. A lossByte of 0 stops conversion at a character
	''' the encoding cannot hold, a zero isExternalRepresentation adds no byte order mark, and
	''' IntPtr.Zero for usedBufLen skips reporting the bytes written.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Private Shared Function CFStringGetBytes(ByVal cfStr As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByVal range As CFRange, ByVal encoding As UInteger, ByVal lossByte As Byte, ByVal isExternalRepresentation As Byte, ByVal buf As Byte(), ByVal bufCount As Integer, ByVal usedBufLen As IntPtr) As Integer
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFStringGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFNumberGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFBooleanGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDateGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDataGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDictionaryGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFArrayGetTypeID() As UInteger

	End Function
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDateGetAbsoluteTime(ByVal cfDate As IntPtr) As Double
	End Function

	''' <summary>
	''' Returns the 16-byte CFGregorianDate by value, broken out in the given time zone.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Private Shared Function CFAbsoluteTimeGetGregorianDate(ByVal tick As Double, ByVal cfTimezone As IntPtr) As CFGregorianDate
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDataGetLength(ByVal cfdata As IntPtr) As Integer
	End Function

	''' <summary>
	''' Points into the CFData's own storage, so it stays readable only while that CFData is alive;
	''' CFDataGetLength gives how many bytes follow it.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFDataGetBytePtr(ByVal cfdata As IntPtr) As IntPtr
	End Function

	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFNumberGetType(ByVal cfNum As IntPtr) As Integer
	End Function
	''' <summary>
	''' numberType is a CFNumberType code, and ret must be large enough for that type. The result is
	''' nonzero only when the value converted without loss.
	''' </summary>
	<DllImport("CoreFoundation.dll", CallingConvention:=CallingConvention.Cdecl, SetLastError:=True)> _
	Public Shared Function CFNumberGetValue(ByVal cfNum As IntPtr, ByVal numberType As Integer, <MarshalAs(UnmanagedType.LPArray)> ByVal ret As Byte()) As Byte
	End Function

	''' <summary>
	''' kCFStringEncodingUTF16LE: the code units of a .NET string, so a CFString's length in
	''' characters gives its length in bytes.
	''' </summary>
	Private Const kCFStringEncodingUTF16LE As UInteger = &H14000100UI

	''' <summary>
	''' A new CFString holding value, made from a CFData of its UTF-16 bytes.
	''' </summary>
	Friend Shared Function StringToCFString(ByVal value As String) As IntPtr
		' Encoding.Unicode.GetBytes writes UTF-16LE with no byte order mark, so "ab" becomes 4
		' bytes: 61 00 62 00.
		Dim buf As Byte() = System.Text.Encoding.Unicode.GetBytes(value)
		' IntPtr.Zero selects the default allocator for both objects. The CFString is decoded from
		' the temporary CFData with the same UTF-16LE encoding, and the Create rule makes the
		' caller the owner of the returned string.
		Return CFStringCreateFromExternalRepresentation(IntPtr.Zero, CFDataCreate(IntPtr.Zero, buf, buf.Length), kCFStringEncodingUTF16LE)
	End Function

	''' <summary>
	''' The text of a CFString, or Nothing for a null reference.
	''' </summary>
	Friend Shared Function CFStringToString(ByVal cfString As IntPtr) As String
		If cfString = IntPtr.Zero Then Return Nothing
		' Length counts UTF-16 code units, so for "héllo" len is 5 and buf gets indexes 0 to 9,
		' ten bytes. For an empty string, buf(-1) makes a zero-length array and the result is an
		' empty string.
		Dim len As Integer = CFStringGetLength(cfString)
		Dim buf(len * 2 - 1) As Byte
		' The whole range is requested, so a full conversion fills buf exactly.
		CFStringGetBytes(cfString, New CFRange(0, len), kCFStringEncodingUTF16LE, 0, 0, buf, buf.Length, IntPtr.Zero)
		Return System.Text.Encoding.Unicode.GetString(buf)
	End Function
End Class
