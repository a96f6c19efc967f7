/*
 * Builds an OData request message entirely in memory so an outgoing request can be previewed
 * rather than sent. Both OData libraries' interface members forward to the same internal methods,
 * so either library's writer fills one case-insensitive header map and one in-memory body stream.
 * After writing, GetQuery returns the body as text.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Galtario.Data
{
	// For previewing
	internal partial class HttpClientRequestMessagePreview : Microsoft.Data.OData.IODataRequestMessage, Microsoft.OData.Core.IODataRequestMessage, IDisposable
	{
		public HttpClientRequestMessagePreview(string uri)
		{
			// System.Uri throws here on a relative or malformed string, so only absolute URIs are
			// accepted.
			RequestUri = new System.Uri(uri);
			// Names match case-insensitively, so "Content-Type" and "content-type" are one entry.
			RequestHeaders = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			RequestStream = new MemoryStream();
		}

		internal Uri Url
		{
			get { return RequestUri; }
			// The setter always throws, so the constructor's URI is final.
			set { throw new ArgumentException("Request Uri cannot be changed"); }
		}

		internal string Method
		{
			get { return RequestMethod; }
			set { RequestMethod = value; }

		}

		internal void SetHeader(string headerName, string headerValue)
		{
			// The indexer overwrites, so a repeated header keeps only its last value.
			RequestHeaders[headerName] = headerValue;
		}

		void Microsoft.Data.OData.IODataRequestMessage.SetHeader(string headerName, string headerValue)
		{
			this.SetHeader(headerName, headerValue);
		}

		void Microsoft.OData.Core.IODataRequestMessage.SetHeader(string headerName, string headerValue)
		{
			this.SetHeader(headerName, headerValue);
		}

		internal string GetHeader(string headerName)
		{
			string headerValue = null;
			// An absent header yields null rather than throwing.
			RequestHeaders.TryGetValue(headerName, out headerValue);
			return headerValue;
		}

		string Microsoft.Data.OData.IODataRequestMessage.GetHeader(string headerName)
		{
			return this.GetHeader(headerName);
		}

		string Microsoft.OData.Core.IODataRequestMessage.GetHeader(string headerName)
		{
			return this.GetHeader(headerName);
		}

		internal IEnumerable<KeyValuePair<string, string>> Headers
		{
			get { return RequestHeaders; }
		}

		internal Stream GetStream()
		{
			// Every call returns the same stream, so writes accumulate into one body.
			return RequestStream;
		}

		Stream Microsoft.Data.OData.IODataRequestMessage.GetStream()
		{
			return this.GetStream();
		}

		Stream Microsoft.OData.Core.IODataRequestMessage.GetStream()
		{
			return this.GetStream();
		}

		/// <summary>
		/// Reads the whole body from the start, then closes the stream, so the message cannot be
		/// written or queried again after this call. Bytes are decoded as UTF-8.
		/// </summary>
		internal string GetQuery()
		{
			UTF8Encoding encoder = new UTF8Encoding();
			// The checked cast throws OverflowException if the body exceeds int.MaxValue bytes.
			byte[] bytes = new byte[checked((int)RequestStream.Length)];
			// The writer leaves the position at the end, so it must be rewound before reading.
			RequestStream.Seek(0, System.IO.SeekOrigin.Begin);
			RequestStream.Read(bytes, 0, checked((int)RequestStream.Length));
			RequestStream.Close();
			return encoder.GetString(bytes);
		}

		#region IDisposable Support
		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{
				if (disposing && RequestStream != null)
				{
					RequestStream.Close();
				}

				// The stream is nulled and the flag set, so later Dispose calls do nothing and
				// GetStream returns null.
				RequestStream = null;
			}
			disposedValue = true;
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion
	}
}
