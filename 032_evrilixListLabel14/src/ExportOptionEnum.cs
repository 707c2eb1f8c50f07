		/*
		 * Translates an LlExportOption value into its dotted option key by a single switch. For
		 * example, ExportMailSmtpServerAddress becomes "Export.Mail.SMTP.ServerAddress". The keys
		 * fall under prefixes such as Export, Picture, Verbosity, HTML, Layouter, PDF, TXT, TTY,
		 * TIFF, XLS and XML, with a few keys that have no prefix at all. The class is static and
		 * keeps no state, so GetString can be called at any time and in any order. A value that
		 * has no case returns an empty string rather than throwing, so callers have to treat "" as
		 * meaning no key.
		 */
		namespace evrilix.ListLabel14
{
    /// <summary>
    /// Interne Hilfsklasse für die Settings von ListLabel
    /// </summary>
    static class ExportOptionEnum
    {
        /// <summary>
        /// Interne Hilfsklasse für die Settings von ListLabel
        /// </summary>
		public static string GetString(LlExportOption exportOption)
		{
			// Every case returns at once, so no case falls through into another. The key text is
			// written out by hand and is not built from the enum member name, so its casing and
			// segments can differ from that name. When adding a member, copy the key text exactly
			// rather than deriving it.
			switch (exportOption)
			{
				case LlExportOption.ExportFile:
					return ("Export.File");

				case LlExportOption.ExportPath:
					return ("Export.Path");

				case LlExportOption.ExportAllInOneFile:
					return ("Export.AllInOneFile");

				case LlExportOption.ExportTarget:
					return ("Export.Target");

				case LlExportOption.ExportQuiet:
					return ("Export.Quiet");

				case LlExportOption.ExportShowResult:
					return ("Export.ShowResult");

				case LlExportOption.ExportShowResultAvailable:
					return ("Export.ShowResultAvailable");

				case LlExportOption.ExportSendAsMail:
					return ("Export.SendAsMail");

				case LlExportOption.ExportSendAsMailAvailable:
					return ("Export.SendAsMailAvailable");

				// Mail options add a separate "Mail" segment, so ExportMailBody maps to
				// "Export.Mail.Body", not "Export.MailBody".
				case LlExportOption.ExportMailBody:
					return ("Export.Mail.Body");

				case LlExportOption.ExportMailAttachmentList:
					return ("Export.Mail.AttachmentList");

				// SMTP settings nest one level deeper under an upper-case "SMTP" segment, giving
				// four-part keys such as "Export.Mail.SMTP.ServerTimeOut".
				case LlExportOption.ExportMailSmtpServerTimeOut:
					return ("Export.Mail.SMTP.ServerTimeOut");

				case LlExportOption.ExportMailSmtpServerAddress:
					return ("Export.Mail.SMTP.ServerAddress");

				case LlExportOption.ExportMailSmtpServerPort:
					return ("Export.Mail.SMTP.ServerPort");

				case LlExportOption.ExportMailSmtpUser:
					return ("Export.Mail.SMTP.User");

				case LlExportOption.ExportMailSmtpPassword:
					return ("Export.Mail.SMTP.Password");

				case LlExportOption.ExportMailSmtpProxyType:
					return ("Export.Mail.SMTP.ProxyType");

				case LlExportOption.ExportMailSmtpProxyAddress:
					return ("Export.Mail.SMTP.ProxyAddress");

				case LlExportOption.ExportMailSmtpProxyPort:
					return ("Export.Mail.SMTP.ProxyPort");

				case LlExportOption.ExportMailSmtpProxyUser:
					return ("Export.Mail.SMTP.ProxyUser");

				case LlExportOption.ExportMailSmtpProxyPassword:
					return ("Export.Mail.SMTP.ProxyPassword");

				case LlExportOption.ExportMailSmtpSenderAddress:
					return ("Export.Mail.SMTP.SenderAddress");

				case LlExportOption.ExportMailSmtpSenderName:
					return ("Export.Mail.SMTP.SenderName");

				case LlExportOption.ExportMailSmtpReplyTo:
					return ("Export.Mail.SMTP.ReplyTo");

				case LlExportOption.ExportMailSmtpFrom:
					return ("Export.Mail.SMTP.From");

				// The recipient keys sit directly under "Export.Mail" with no SMTP segment, even
				// though the sender and reply-to keys above do have one.
				case LlExportOption.ExportMailTo:
					return ("Export.Mail.To");

				// The key uses "CC" in capitals, and "BCC" below does the same, while the enum
				// members are spelled Cc and Bcc.
				case LlExportOption.ExportMailCc:
					return ("Export.Mail.CC");

				case LlExportOption.ExportMailBcc:
					return ("Export.Mail.BCC");

				case LlExportOption.ExportMailProvider:
					return ("Export.Mail.Provider");

				case LlExportOption.ExportMailSubject:
					return ("Export.Mail.Subject");

				case LlExportOption.ExportMailShowDialog:
					return ("Export.Mail.ShowDialog");

				case LlExportOption.ExportMailSendResultAs:
					return ("Export.Mail.SendResultAs");

				case LlExportOption.ExportSaveAsZip:
					return ("Export.SaveAsZip");

				case LlExportOption.ExportSaveAsZipAvailable:
					return ("Export.SaveAsZipAvailable");

				case LlExportOption.ExportZipFile:
					return ("Export.ZipFile");

				case LlExportOption.ExportZipPath:
					return ("Export.ZipPath");

				case LlExportOption.ExportOnlyTableData:
					return ("Export.OnlyTableData");

				case LlExportOption.ExportSignResult:
					return ("Export.SignResult");

				case LlExportOption.ExportSignResultAvailable:
					return ("Export.SignResultAvailable");

				case LlExportOption.ExportSignatureProvider:
					return ("Export.SignatureProvider");

				case LlExportOption.ExportSignatureFormat:
					return ("Export.SignatureFormat");

				// Picture options use their own "Picture." prefix instead of "Export.", even
				// though they appear in the same enum.
				case LlExportOption.PictureJpegEncoding:
					return ("Picture.JpegEncoding");

				case LlExportOption.PictureJpegQuality:
					return ("Picture.JpegQuality");

				case LlExportOption.PictureBitsPerPixel:
					return ("Picture.BitsPerPixel");

				// UsePosFrame returns a bare key with no prefix segment, and Resolution further
				// down does the same.
				case LlExportOption.UsePosFrame:
					return ("UsePosFrame");

				case LlExportOption.VerbosityRectangle:
					return ("Verbosity.Rectangle");

				case LlExportOption.VerbosityBarcode:
					return ("Verbosity.Barcode");

				case LlExportOption.VerbosityDrawing:
					return ("Verbosity.Drawing");

				case LlExportOption.VerbosityEllipse:
					return ("Verbosity.Ellipse");

				case LlExportOption.VerbosityLine:
					return ("Verbosity.Line");

				case LlExportOption.VerbosityText:
					return ("Verbosity.Text");

				// Each Frames variant adds a third segment to its base key, so VerbosityTextFrames
				// maps to "Verbosity.Text.Frames".
				case LlExportOption.VerbosityTextFrames:
					return ("Verbosity.Text.Frames");

				case LlExportOption.VerbosityRtf:
					return ("Verbosity.Rtf");

				// This key spells "RTF" in capitals, while VerbosityRtf above maps to
				// "Verbosity.Rtf", so the two related keys differ in case.
				case LlExportOption.VerbosityRtfFrames:
					return ("Verbosity.RTF.Frames");

				case LlExportOption.VerbosityTable:
					return ("Verbosity.Table");

				case LlExportOption.VerbosityTableCell:
					return ("Verbosity.Table.Cell");

				case LlExportOption.VerbosityTableFrames:
					return ("Verbosity.Table.Frames");

				case LlExportOption.VerbosityLLXObject:
					return ("Verbosity.LLXObject");

				// The enum suffix HtmlObject maps to the shorter segment "HTMLObj" under
				// "Verbosity.LLXObject".
				case LlExportOption.VerbosityLLXObjectHtmlObject:
					return ("Verbosity.LLXObject.HTMLObj");

				case LlExportOption.HtmlCharset:
					return ("HTML.Charset");

				case LlExportOption.HtmlTitle:
					return ("HTML.Title");

				case LlExportOption.HtmlFormHeader:
					return ("HTML.FormHeader");

				case LlExportOption.HtmlFormFooter:
					return ("HTML.FormFooter");

				case LlExportOption.LayouterPercentaged:
					return ("Layouter.Percentaged");

				case LlExportOption.LayouterFixedPageHeight:
					return ("Layouter.FixedPageHeight");

				case LlExportOption.PdfTitle:
					return ("PDF.Title");

				case LlExportOption.PdfSubject:
					return ("PDF.Subject");

				case LlExportOption.PdfKeywords:
					return ("PDF.Keywords");

				// The encryption switches and level share the "PDF.Encryption." prefix, while the
				// two password keys that follow sit directly under "PDF.".
				case LlExportOption.PdfEncryptionEncryptFile:
					return ("PDF.Encryption.EncryptFile");

				case LlExportOption.PdfEncryptionEnablePrinting:
					return ("PDF.Encryption.EnablePrinting");

				case LlExportOption.PdfEncryptionEnableChanging:
					return ("PDF.Encryption.EnableChanging");

				case LlExportOption.PdfEncryptionEnableCopying:
					return ("PDF.Encryption.EnableCopying");

				case LlExportOption.PdfEncryptionLevel:
					return ("PDF.Encryption.Level");

				case LlExportOption.PdfOwnerPassword:
					return ("PDF.OwnerPassword");

				case LlExportOption.PdfUserPassword:
					return ("PDF.UserPassword");

				case LlExportOption.PdfFontMode:
					return ("PDF.FontMode");

				case LlExportOption.PdfExcludedFonts:
					return ("PDF.ExcludedFonts");

				case LlExportOption.PdfCompressStreamMethod:
					return ("PDF.CompressStreamMethod");

				case LlExportOption.PdfJpegQuality:
					return ("PDF.JpegQuality");

				case LlExportOption.Resolution:
					return ("Resolution");

				case LlExportOption.TxtFrameChar:
					return ("TXT.FrameChar");

				case LlExportOption.TxtSeparatorChar:
					return ("TXT.SeparatorChar");

				case LlExportOption.TxtIgnoreGroupLines:
					return ("TXT.IgnoreGroupLines");

				case LlExportOption.TxtIgnoreHeaderFooterLines:
					return ("TXT.IgnoreHeaderFooterLines");

				case LlExportOption.TxtCharset:
					return ("TXT.Charset");

				case LlExportOption.TtyEmulation:
					return ("TTY.Emulation");

				case LlExportOption.TtyDestination:
					return ("TTY.Destination");

				case LlExportOption.TtyDefaultFilename:
					return ("TTY.DefaultFilename");

				case LlExportOption.TtyAdvanceAfterPrint:
					return ("TTY.AdvanceAfterPrint");

				case LlExportOption.TiffCompressionType:
					return ("TIFF.CompressionType");

				case LlExportOption.TiffCompressionQuality:
					return ("TIFF.CompressionQuality");

				case LlExportOption.XlsFontScalingPercentage:
					return ("XLS.FontScalingPercentage");

				case LlExportOption.XlsPrintingZoom:
					return ("XLS.PrintingZoom");

				case LlExportOption.XlsTitle:
					return ("XLS.Title");

				case LlExportOption.XlsIgnoreGroupLines:
					return ("XLS.IgnoreGroupLines");

				case LlExportOption.XlsIgnoreHeaderFooterLines:
					return ("XLS.IgnoreHeaderFooterLines");

				// The key uses "Linewrap" with a lower-case w, while the enum member spells it
				// LineWrap.
				case LlExportOption.XlsIgnoreLineWrapForDataOnlyExport:
					return ("XLS.IgnoreLinewrapForDataOnlyExport");

				case LlExportOption.XlsConvertNumeric:
					return ("XLS.ConvertNumeric");

				case LlExportOption.XlsAllPagesOneSheet:
					return ("XLS.AllPagesOneSheet");

				case LlExportOption.XlsWorksheetName:
					return ("XLS.WorksheetName");

				case LlExportOption.XmlCharset:
					return ("XML.Charset");

				case LlExportOption.XmlTitle:
					return ("XML.Title");

				// Any value without a case lands here. This covers an integer cast to
				// LlExportOption that matches no member and any member added to the enum without a
				// case. The result is string.Empty rather than null or an exception.
				default:
					return (string.Empty);
			}
		}
    }
}
