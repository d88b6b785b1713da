namespace DRARITEC.ImageMan.Codecs
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.IO;
	using System.Runtime.InteropServices;
	using System.Diagnostics;
	using DRARITEC.ImageMan;
	using DRARITEC.Licensing;

	/// <summary>
	/// "PdfDecoder" is an ImageMan.NET plug-in Decoder for reading PDF files
	/// </summary>
	public partial class PdfDecoder : ImDecoder, IDisposable
	{
		#region Member Variables
		/// <summary>
		/// Native document handle; null means no document is open, and LoadFpdf only loads when it
		/// is null.
		/// </summary>
		private unsafe void *_pdfHandle;
		/// <summary>
		/// Native page handle for _page; closed and nulled by UnLoadFPDF, reloaded by LoadPage when
		/// dirty or null.
		/// </summary>
		private unsafe void *_pdfPage;

		private SeekableReadOnlyStream _stream;
		private string _password; 
			
		private bool _loaded;
		private int _page;
		private PdfColorDepth _colorDepth;
		private int _dpi;
		private bool _pageDirty;
		private Boolean	_loadImImageAtOriginalColorDepth;
		/// <summary>
		/// Per-page colour information indexed by page number; only used when it is non-null and
		/// _page is within its Count.
		/// </summary>
		private ArrayList	_pDFColorInformation;

		//wrapper function to read data from a seekable readonlystream.
		#region LoadDataFromStream
		private int LoadDataFromStream(IntPtr param, System.UInt32 position, IntPtr pBuf, System.UInt32 size)
		{
			byte[]	ba = null;
			Int32	rVal;

			// A zero-length request leaves pBuf untouched and still reports success.
			if (size > 0)
			{	
				// Native code asks for arbitrary offsets, so each call seeks from the start
				// instead of relying on the current position.
				_stream.Seek((long)position, SeekOrigin.Begin);
				ba = new byte[ (int)size ];
				int length = _stream.Read( ba, 0, (int)size );
				// The full requested size is copied even if Read returned fewer bytes; the unread
				// tail of ba stays zero.
				Marshal.Copy(ba, 0, pBuf, (int)size);
				ba = null;
			}
			// The callback always returns 1, so native code never sees a read failure through this
			// return value.
			rVal = 1;

			return rVal;
		}
		#endregion

		//FPSDK Function Pointers
		//the functions are being invoked from native code
		//FPSDK callbacks must be cdecl calling convention
		PDFLoadData load;
		/// <summary>
		/// Points to global memory holding a copy of the load structure; freed and reset to zero in
		/// UnLoadFPDF.
		/// </summary>
		IntPtr pstatusp = IntPtr.Zero;

		#endregion

		private void ReleaseResources()
		{
			this.UnLoadFPDF();
		}
	
		///<summary>
		///Dispose
		///</summary>
		///<param name="disposing" type="bool">
		///	<para>
		///disposing
		///</para>
		///</param>
		/// <include file='FullDoc.xml' path='//Param[@name="disposing"]/*' />
		protected virtual unsafe void Dispose([MarshalAs( UnmanagedType.U1 )] bool disposing)
		{
			if(disposing)
			{
                this.ReleaseResources();
            }
		}

		///<summary>
		///Dispose
		///</summary>
		public sealed override void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		///<summary>
		///Clone
		///</summary>
		///<returns>ImDecoder</returns>
		/// <include file='FullDoc.xml' path='//Method[@name="Clone"]/*' />
		public override ImDecoder Clone()
		{
			ImDecoder copy = null;
			
			// Make new case to
			copy = new PdfDecoder();

			// Copy properties to
			((PdfDecoder)copy).ColorDepth = this._colorDepth;
			((PdfDecoder)copy).DPI = this._dpi;
			((PdfDecoder)copy).Password = this._password;

			// Return object
			return copy;
		}

		/// <summary>
		/// Stream property
		/// </summary>
		public override SeekableReadOnlyStream Stream
		{
			get
			{
				return _stream;
			}
			set
			{
				this._stream = value;
				// A new stream invalidates the open document and page, so both are closed and
				// _loaded is cleared.
				this.UnLoadFPDF();
			}
		}
		/// <summary>
		/// IsImage
		/// </summary>
        /// <param name="stream">the stream to check</param>
        /// <returns>if the stream is a PDF file</returns>
        [return: MarshalAs( UnmanagedType.U1 )]
		public override bool IsImage(SeekableReadOnlyStream stream)
		{
			Byte[]	ba = null;							// Byte array
			// Only the first four bytes are compared; a stream with fewer than four bytes left
			// leaves the remaining array entries at zero, which never match.
			bool	found = false;						// is this a PDF file

			// Create new storage array
			ba = new Byte[4];

			// Save current position
			long currentPosition = stream.Position;			
		
			// Read next 4 bytes - this should be "%PDF"
			stream.Read(ba, 0, 4);

			// Check for %PDF in the stream
			if( ba[0] ==	37 &&							// %
				ba[1] ==	80 &&							// P
				ba[2] ==	68 &&							// D
				ba[3] ==	70) found = true;				// F

			// Reset position
			stream.Position = currentPosition;

			// Clear Array
			ba = null;

			// return result
			return found;
		}

		/// <summary>
		/// Loads an ImImage from the stream
		/// </summary>
		/// <param name="process">progress event handler</param>
		/// <returns>the ImImage from the stream</returns>
		unsafe public override ImImage Load(ProcessEventHandler process)
		{
			ImImage	image = null;
			ImImage	dither = null;
			int		bitDepth;
			global::HDC__*	hDC = null;
		    ImageInfo imageInfo; 
			PDFColorInformation pDFColorInformation = null;

			imageInfo = this.GetImageInfo();

			ImPalette imPalette = null;

			if(this._stream == null){
				throw new InvalidOperationException("Stream property must be set prior to calling this method"); 
			}

			try
			{
				//check whether we're creating an image with the same color depth as the sytem for viewing
				if(this._loadImImageAtOriginalColorDepth && this._page >= 0 && (null != this._pDFColorInformation) && this._page < this._pDFColorInformation.Count)
				{
					pDFColorInformation = (PDFColorInformation)this._pDFColorInformation[this._page];
					
					//determine which bit depth to render at
					switch(pDFColorInformation._pdfColorDepth)
					{																
						case PdfColorDepth.PdfGray:
						case PdfColorDepth.PdfMono:
							bitDepth = 1;
							break;										
						case PdfColorDepth.PdfRGBA:
							bitDepth = 3;
							break;
						case PdfColorDepth.PdfRGBx:
							bitDepth = 4;
							break;
						default:										
							bitDepth = 2;
							break;
					}

					//pdf images are 300 dpi - so just render them
					switch(bitDepth)
					{
						case 1:
							imPalette = new ImPalette(256, PaletteType.Gray);
							image = new ImImage(imageInfo.Width, imageInfo.Height, PixelFormat.Format8bppIndexed, Color.Black, imPalette);
							break;
						default:
							image = new ImImage(imageInfo.Width, imageInfo.Height, PixelFormat.Format24bppRgb, Color.White);
							break;
					}

				    // Create DC
					hDC = Module1.CreateCompatibleDC( null );
					// The image's DIB section is selected into a memory DC so the renderer draws
					// straight into the image bits; the old object is reselected before the DC is
					// deleted in finally.
					if(hDC != null)
					{
						void* hDCObj = (void*)(IntPtr)image.DibSection;
						void* oldObj = Module1.SelectObject(hDC, hDCObj);
						Module1.FPDF_RenderPage(hDC, this._pdfPage, 0, 0, image.Width, image.Height, 0, 0x01);
						Module1.SelectObject(hDC, oldObj);
					}
					else
					{
						throw new ImageLoadException("Failed to create DC for rendering PDF");
					}

					
					// Set resolution
					image.Resolution = new Resolution((double)this._dpi, (double)this._dpi, ResolutionUnits.PixelsPerInch);
					dither = null;

					//dither as necessary
					if(PixelFormat.Format1bppIndexed == pDFColorInformation._pdfPixelFormat)
					{
						dither = Module1.DitherToBW(image, 0, null, null);						

					}
					
					// With a password set, reduction builds its own palette; without one the
					// palette stored in the page's colour information is reused.
					if(null != this._password && this._password.Length > 0)
					{

						//now grayscale/reduce
						if(PixelFormat.Format4bppIndexed == pDFColorInformation._pdfPixelFormat)
						{							
							dither = Module1.ReduceColorToColor(image, 16, 0, null, null, null);						
						}
						else
						{
							if(PixelFormat.Format8bppIndexed == pDFColorInformation._pdfPixelFormat)
							{							
								dither = Module1.ReduceColorToColor(image, 256, 0, null, null, null);						
							}
						}
					}
						//or preserve color palette
					else
					{
						if(PixelFormat.Format4bppIndexed == pDFColorInformation._pdfPixelFormat)
						{							
							dither = Module1.ReduceColorToColor(image, 16, 0, pDFColorInformation._palette, null, null);						
						}
						else
						{
							if(PixelFormat.Format8bppIndexed == pDFColorInformation._pdfPixelFormat)
							{							
								dither = Module1.ReduceColorToColor(image, 256, 0, pDFColorInformation._palette, null, null);						
							}
						}

					}
					// The reduced image replaces the rendered one, so annotations, attributes, tag
					// and resolution are carried over before the original is disposed.
					if(null != dither)
					{
						dither.AnnotationMarks = image.AnnotationMarks;
						dither.Attributes = image.Attributes;
						dither.Tag=image.Tag;
						dither.Resolution = image.Resolution;

						((IDisposable)image)?.Dispose();
						image = dither;
					}
					
				}

				else
				{
					//create a new image to accomodate less warping and custom pixel formats caused by GDI+
					if(PdfColorDepth.PdfGray == this._colorDepth || PdfColorDepth.PdfMono == this._colorDepth)
					{
						imPalette = new ImPalette(256, PaletteType.Gray);
						image = new ImImage(imageInfo.Width, imageInfo.Height, imageInfo.PixelFormat, Color.White, imPalette);
					}					
					else
					{
						image = new ImImage(imageInfo.Width, imageInfo.Height, imageInfo.PixelFormat, Color.White);
					}
					
					// Set resolution
					image.Resolution = new Resolution((double)this._dpi, (double)this._dpi, ResolutionUnits.PixelsPerInch);

					hDC = Module1.CreateCompatibleDC( null );
					if(hDC != null)
					{
						void* hDCObj = (void*)(IntPtr)image.DibSection;
						void* oldObj = Module1.SelectObject(hDC, hDCObj);
						Module1.FPDF_RenderPage(hDC, this._pdfPage, 0, 0, image.Width, image.Height, 0, 0x01);
						Module1.SelectObject(hDC, oldObj);
					}
					else
					{
						throw new ImageLoadException("Failed to create DC for rendering PDF");
					}
				}
			}
			finally
			{
				if ( hDC != null )
				{
					Module1.DeleteDC( hDC );
				}
			}

			// The licence check runs after rendering, so a trial watermark is drawn onto the
			// final, possibly reduced, image.
			if ((!DRARITECLicenseProvider.IsLicensed(image.GetType(), image, ImageManProductOptions.Plugins)) && (image != null))
			{
				CodecHelpers.WatermarkImage(image, "ImageMan.Net PDF Import Version {0} Trial");
			}

			return image;

		}
		
		/// <summary>
		/// ColorDepth desired for PDF to be decoded at
		/// </summary>
		public PdfColorDepth ColorDepth
		{
			get
			{
				return this._colorDepth;
			}set{
				this._colorDepth = value;
			}
		}

		/// <summary>
		/// DPI to decode PDF at
		/// </summary>
		public int DPI
		{
			get
			{
				return this._dpi;
			}set{
				this._dpi = value;
			}
		}

		/// <summary>
		/// Gets a string containing the possible file extensions of PDF files (usually "*.pdf")
		/// </summary>
		/// <returns>a string containing the possible file extensions of PDF files</returns>
		public override string FilterString
		{
			get
			{
				return "Adobe Acrobat PDF|*.pdf";
			}
		}

		/// <summary>
		/// Gets or sets whether to load pdf images into ImImage objects with pixel 
		/// format options based on the bit depth of pdf image.
		/// </summary>
		public bool LoadImImageAtOriginalColorDepth
		{
			[return: MarshalAs( UnmanagedType.U1 )]
			get{
				return this._loadImImageAtOriginalColorDepth;
			}
			[param: MarshalAs( UnmanagedType.U1 )]
			set{
				this._loadImImageAtOriginalColorDepth = value;
			}
		}
		
		/// <summary>
		/// The number of pages in the PDF file
		/// </summary>
		public override unsafe int Pages
		{
			get
			{
				//loads the file - this is necessary, because it's possible to call Pages,
				//without calling the Page Property
				if(!this._loaded)
				{
					// Returns 0 pages when no stream is set, because LoadFpdf then leaves _loaded
					// false.
					if(false == this.LoadFpdf())
					{
						return 0;
					}
				}
				return Module1.FPDF_GetPageCount(this._pdfHandle);
			}
				
		}
		/// <summary>
		/// The Page to load from the PDF file (zero-based)
		/// </summary>
		public override unsafe int Page
		{
			get
			{
				return this._page;
			}
			set{
				// Marks the page dirty only when a page is already open and the index changes;
				// LoadPage then closes and reloads it.
				if(this._pdfPage != null && value != this._page)
				{
					//make page as dirty - load new Page
					this._pageDirty = true;
				}
				this._page = value;
			}
		}
		/// <summary>
		/// Password to access PDF file with
		/// </summary>
		public string Password
		{
			get
			{
				return this._password;
			}
			set
			{
				this._password = value;
			}
		}

		//Load PDF file 
		[return: MarshalAs( UnmanagedType.U1 )]
		unsafe protected bool LoadFpdf()
		{
			byte *plainTextKey = null;
			Exception exp = null;

			//load Fpdfk SDK if necessary
			if ( (null != this._stream) && (null == this._pdfHandle) )
			{
				// The colour information is parsed before the native document is opened, and only
				// when original-depth loading is requested.
				if(this._loadImImageAtOriginalColorDepth)
				{
					//determine if it's an ImageMan.Net PDF file
					this.ParseIfImageManPdfFile();
				}

				try
				{
					//setup a FPDF_FILEACCESS to send the data as a custom stream
					//the FPDFK sdk will call this when the memory is needed
					load = new PDFLoadData();
					// Convert.ToInt32 throws for streams of 2 GB or more; the exception is caught
					// below and ends in ImageLoadException.
					load.filelen = Convert.ToInt32(this._stream.Length);
					load.callback = new LoadDataCallBak(LoadDataFromStream);

					// The structure is copied into zero-initialised movable global memory; the
					// managed delegate in load must stay reachable while native code may call it.
					pstatusp = (IntPtr)(Module1.GlobalLock(Module1.GlobalAlloc(0x0042, (uint)Marshal.SizeOf(load))));
					Marshal.StructureToPtr(load, pstatusp, false);

					//convert the password to bytes
					System.IntPtr pinnedPassword = Marshal.StringToHGlobalAnsi( this._password);
					plainTextKey = (byte *) pinnedPassword.ToPointer();

					//load the document
					this._pdfHandle = Module1.FPDF_LoadCustomDocument((FPDF_FILEACCESS *)pstatusp.ToPointer(), plainTextKey);
				}
				catch(Exception e)
				{
					exp = e;
					Debug.Write(string.Format("Error loading pdf file: {0}", e.ToString()));
				}
				finally
				{
					// The ANSI password copy is freed as soon as the load call returns, success or
					// not.
					if(plainTextKey != null)
					{
						IntPtr ptrPlainTextKey = new IntPtr(plainTextKey);
						Marshal.FreeHGlobal(ptrPlainTextKey);
					}
				}

				// Any failure, caught exception or null handle from the SDK, surfaces as a single
				// ImageLoadException.
				if(null == this._pdfHandle)
				{
					//actual exception is written earlier to the debug output
					throw new ImageLoadException("Error loading pdf file.");
				}
			
				//set initial flags
				this._loaded = true;
				// Opening a document always resets the current page to the first one.
				this._page = 0;
			}

			return this._loaded;
		}

		//load Pdf file Page
		[return: MarshalAs( UnmanagedType.U1 )]
		unsafe protected bool LoadPage()
		{
			//load a PDF page if necessary
			if( this._pageDirty || null == this._pdfPage ) 
			{
				if (this._pdfPage != null)
				{
					//close current Page
					Module1.FPDF_ClosePage(this._pdfPage);
				}

				//load the new Page
				this._pdfPage = Module1.FPDF_LoadPage(this._pdfHandle, this._page);
				if( null == this._pdfPage ) throw new ImageLoadException(string.Format("Unable to load pdf Page {0}.", this._page));
			}

			return true;
		}
		
		//close the Pdf document
		unsafe protected void UnLoadFPDF()
		{
			//close the Page
			if ( null != this._pdfPage )
			{
				Module1.FPDF_ClosePage(this._pdfPage);
				this._pdfPage = (void*)(IntPtr)0;
			}

			//close the Pdf file
			if ( null != this._pdfHandle )
			{
				Module1.FPDF_CloseDocument(this._pdfHandle);
				this._pdfHandle = (void*)(IntPtr)0;
			}

			// The global block is found again through GlobalHandle from the locked pointer, then
			// unlocked and freed.
			if(pstatusp != IntPtr.Zero)
			{
				Module1.GlobalUnlock(Module1.GlobalHandle(pstatusp.ToPointer()));
				Module1.GlobalFree(Module1.GlobalHandle(pstatusp.ToPointer()));
                pstatusp = IntPtr.Zero;
			}
			this._loaded = false;
		}

	}
}
