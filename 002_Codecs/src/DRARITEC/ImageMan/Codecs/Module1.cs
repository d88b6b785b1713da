using System;
using System.Runtime.InteropServices;
using System.Drawing;
using DRARITEC.ImageMan;

namespace DRARITEC.ImageMan.Codecs
{
	//PDF Color depth
	public enum PdfColorDepth{PdfRGBA = 4, PdfRGBx = 3, PdfRGB = 2, PdfGray = 1, PdfMono = 0};

	#region Errors
	internal enum ManagedErrorEnums
	{
		 IDSNONE		= 0
		,IDSNOOPEN	= 1
		,IDSREADERR	= 2
		,IDSMEMERR	= 3
		,IDSINVHAND	= 4
		,IDSEOF		= 5
		,IDSNOPRINT	= 6
		,IDSBADMAN	= 7
		,IDSBADVER	= 8
		,IDSPROCESS	= 9
		,IDSINTERLACED = 10
		,IDSBADSIG	= 11
		,IDSINVPAGE	= 12
		,IDSBADPORTION = 13
		,IDSBADSWAP	= 14
		,IDSBADBITS	= 15
		,IDSBADCOMPRESS = 16
		,IDSBADPLANES = 17
		,IDSBADCONFIG = 18
		,IDSBADPREDICTOR = 19

	}

	#endregion 

    //open call-back function
    /// <include file='FullDoc.xml' path='//Delegate[@name="OpenCallBak"]/*' />
    public unsafe delegate int OpenCallBak(int flags, IntPtr* handle);

    /// <include file='FullDoc.xml' path='//Delegate[@name="CloseCallBak"]/*' />
    public delegate int CloseCallBak(IntPtr handle);

	//read call-back function
	/// <include file='FullDoc.xml' path='//Delegate[@name="ReadCallBak"]/*' />
	public delegate int ReadCallBak(IntPtr handle, IntPtr buffer, int bytesToRead);

	//write call-back function
	/// <include file='FullDoc.xml' path='//Delegate[@name="WriteCallBak"]/*' />
	public delegate int WriteCallBak(IntPtr handle, IntPtr buffer, int bytesToRead);

	//seek call-back function
	/// <include file='FullDoc.xml' path='//Delegate[@name="SeekCallBak"]/*' />
	public delegate int SeekCallBak(IntPtr handle, int offset, short origin);

	//get character call-back function
	/// <include file='FullDoc.xml' path='//Delegate[@name="GetCharCallBak"]/*' />
	public delegate int GetCharCallBak(IntPtr handle);

	//percent completed call-back function
	/// <include file='FullDoc.xml' path='//Delegate[@name="StatusCallBack"]/*' />
	public delegate int StatusCallBack(IntPtr handle, int percent, int userData);

    /// <summary>
    /// Native code calls this delegate with the cdecl convention; a different convention would
    /// corrupt the stack on each read callback.
    /// </summary>
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    internal delegate int LoadDataCallBak(IntPtr param, System.UInt32 position, IntPtr pBuf, System.UInt32 size);
}
