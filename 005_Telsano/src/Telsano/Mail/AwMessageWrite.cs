/*
 * Builds the text of one outgoing mail message from a header holder and a body holder, both
 * created in the constructor with the charset and encoding choices fixed there. GetMessage writes
 * the header fields in a set order, folding and encoding the subject and address fields through
 * AwMessageProcessing. It then adds MIME-Version and either a single-part text/plain Content-Type
 * or a multipart/mixed Content-Type with a boundary. The body is either the display text,
 * transfer-encoded in the charset, or the prepared part messages framed by boundary lines. Callers
 * fill Header and Body before calling GetMessage, and each call draws a new boundary.
 */
using System;
using System.Text;
using Telsano.ExEncoding;

namespace Telsano.Mail
{
    /// <summary>
    /// A mail message being sent.
    /// </summary>
    public class AwMessageWrite
    {

        #region  Private fields

        /// <summary>
        /// Line ending for every header line, every boundary line, and the blank line between
        /// header and body.
        /// </summary>
        private const string CRLF = "\r\n";
        private AwHeaderWrite _header;
        private AwBodyWrite _body;
        /// <summary>
        /// These defaults match the parameterless constructor: ASCII charset, B encoding for
        /// fields, RFC2231 for parameters, and 7bit transfer.
        /// </summary>
        private Encoding _charsetEnc = Encoding.ASCII;
        private AwHeaderEncodingType _fieldEncodingType = AwHeaderEncodingType.B;
        private AwHeaderEncodingType _parameterEncodingType = AwHeaderEncodingType.RFC2231;
        private AwContentTransferEncodingType _contentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
        /// <summary>
        /// Token written into Content-Transfer-Encoding. The constructors keep it in step with
        /// _contentTransferEncodingType, and GetMessage switches on this string, not the enum, when
        /// it encodes a single-part body.
        /// </summary>
        private string _contentTransferEncoding = "7bit";

        #endregion

        #region  Constructors

        /// <summary>
        /// Initialize the instance.
        /// </summary>
        public AwMessageWrite()
        {
            _charsetEnc = Encoding.ASCII;
            _fieldEncodingType = AwHeaderEncodingType.B;
            _parameterEncodingType = AwHeaderEncodingType.RFC2231;
            _contentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
            _contentTransferEncoding = "7bit";
            _header = new AwHeaderWrite();
            // The body gets the same four settings, so body parts and this header encode text the
            // same way.
            _body = new AwBodyWrite(_charsetEnc, _fieldEncodingType, _parameterEncodingType, _contentTransferEncodingType);
        }

        /// <summary>
        /// Initialize the instance.
        /// </summary>
        /// <param name="charsetEnc">Coded character set</param>
        /// <param name="fieldEncodingType">Header encoding method</param>
        /// <param name="parameterEncodingType">Header parameter encoding method</param>
        /// <param name="contentTransferEncodingType">Method of converting and transferring content</param>
        public AwMessageWrite(Encoding charsetEnc,
                              AwHeaderEncodingType fieldEncodingType,
                              AwHeaderEncodingType parameterEncodingType,
                              AwContentTransferEncodingType contentTransferEncodingType)
        {
            _charsetEnc = charsetEnc;
            _fieldEncodingType = fieldEncodingType;
            _parameterEncodingType = parameterEncodingType;
            _contentTransferEncodingType = contentTransferEncodingType;
            // Maps the enum to its header token. An enum value with no case here keeps the "7bit"
            // set by the field initializer.
            switch (_contentTransferEncodingType)
            {
                case AwContentTransferEncodingType.SevenBit:
                    _contentTransferEncoding = "7bit";
                    break;
                case AwContentTransferEncodingType.EightBit:
                    _contentTransferEncoding = "8bit";
                    break;
                case AwContentTransferEncodingType.Binary:
                    _contentTransferEncoding = "binary";
                    break;
                case AwContentTransferEncodingType.Quoted_Printable:
                    _contentTransferEncoding = "quoted-printable";
                    break;
                case AwContentTransferEncodingType.Base64:
                    _contentTransferEncoding = "base64";
                    break;
            }
            _header = new AwHeaderWrite();
            _body = new AwBodyWrite(_charsetEnc,
                                    _fieldEncodingType,
                                    _parameterEncodingType,
                                    _contentTransferEncodingType);
        }

        #endregion

        #region  Public properties

        /// <summary>
        /// Mail header
        /// </summary>
        public AwHeaderWrite Header
        {
            // Returns the instance made in the constructor. It is never replaced, so changes made
            // through it are what GetMessage reads.
            get { return _header; }
        }

        /// <summary>
        /// Mail body
        /// </summary>
        public AwBodyWrite Body
        {
            get { return _body; }
        }

        #endregion

        #region  Public methods

        /// <summary>
        /// Acquiring Mail Messages
        /// </summary>
        /// <returns>Mail Message</returns>
        public string GetMessage()
        {
            StringBuilder headerText = new StringBuilder();
            StringBuilder bodyText = new StringBuilder();
            string field;
            // Each call gets a fresh GUID string as the boundary. An added Content-Type field with
            // a boundary parameter can replace it further down.
            string boundary = Guid.NewGuid().ToString();

            #region  Get headerText

            // A field is written only when it is not equal to the empty string. Date, Message-Id,
            // In-Reply-To and References go out as given, with no folding or encoding.
            if (_header.Date != "")
            {
                headerText.Append("Date: " + _header.Date + CRLF);
            }
            if (_header.Subject != "")
            {
                // Subject is passed together with its field name to ConvertToFoldedEncodedField.
                // The address fields below pass only the value and put the name in front after
                // conversion.
                field = "Subject: " + _header.Subject;
                field = AwMessageProcessing.ConvertToFoldedEncodedField(field,
                                                                        _charsetEnc,
                                                                        _fieldEncodingType);
                headerText.Append(field + CRLF);
            }
            if (_header.From != "")
            {
                field = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(_header.From,
                                                                                    _charsetEnc,
                                                                                    _fieldEncodingType);
                headerText.Append("From: " + field + CRLF);
            }
            if (_header.Sender != "")
            {
                field = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(_header.Sender,
                                                                                    _charsetEnc,
                                                                                    _fieldEncodingType);
                headerText.Append("Sender: " + field + CRLF);
            }
            if (_header.To != "")
            {
                field = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(_header.To,
                                                                                    _charsetEnc,
                                                                                    _fieldEncodingType);
                headerText.Append("To: " + field + CRLF);
            }
            if (_header.Cc != "")
            {
                field = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(_header.Cc,
                                                                                    _charsetEnc,
                                                                                    _fieldEncodingType);
                headerText.Append("Cc: " + field + CRLF);
            }
            if (_header.Bcc != "")
            {
                field = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(_header.Bcc,
                                                                                    _charsetEnc,
                                                                                    _fieldEncodingType);
                // Bcc is written into the header like the other address fields. AwSmtp.SendMessage
                // leaves lines starting with "bcc:" out of what it transmits but still uses their
                // addresses as recipients.
                headerText.Append("Bcc: " + field + CRLF);
            }
            if (_header.Reply_To != "")
            {
                field = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(_header.Reply_To,
                                                                                    _charsetEnc,
                                                                                    _fieldEncodingType);
                headerText.Append("Reply-To: " + field + CRLF);
            }
            if (_header.Message_Id != "")
            {
                headerText.Append("Message-Id: " + _header.Message_Id + CRLF);
            }
            if (_header.In_Reply_To != "")
            {
                headerText.Append("In-Reply-To: " + _header.In_Reply_To + CRLF);
            }
            if (_header.References != "")
            {
                headerText.Append("References: " + _header.References + CRLF);
            }
            headerText.Append("MIME-Version: 1.0" + CRLF);
            // A null PartMessages selects the single-part layout. Any array, even an empty one,
            // selects multipart.
            if (_body.PartMessages == null)
            {
                // WebName supplies the charset label; for example, Encoding.ASCII gives
                // charset="us-ascii".
                headerText.Append("Content-Type: text/plain; charset=" + "\"" + _charsetEnc.WebName + "\"" + CRLF);
                headerText.Append("Content-Transfer-Encoding: " + _contentTransferEncoding + CRLF);
            }
            else
            {
                // The GUID boundary is written here before the additional fields are scanned. A
                // boundary taken from an added Content-Type field is therefore used in the body
                // but not in this header line.
                headerText.Append("Content-Type: multipart/mixed; boundary=" + "\"" + boundary + "\"" + CRLF);
            }
            // Additional fields are appended verbatim after the generated ones, without folding or
            // encoding.
            if (_header.AdditionalFields != null)
            {
                for (int i = 0; i < _header.AdditionalFields.Length; i++)
                {
                    string additionalField = _header.AdditionalFields[i];
                    headerText.Append(additionalField + CRLF);
                    // The name match is case-insensitive through ToLower. If several added
                    // Content-Type fields carry a non-empty boundary, the last one is used.
                    if (AwMessageProcessing.GetFieldName(additionalField).ToLower() == "content-type")
                    {
                        string boundaryValue = AwMessageProcessing.GetParameterValue(additionalField, "boundary");
                        if (boundaryValue != "")
                        {
                            boundary = boundaryValue;
                        }
                    }
                }
            }

            #endregion

            #region  Get bodyText

            if (_body.PartMessages == null)
            {
                // Both sides are the message charset, so afterBytes is the display text encoded in
                // that charset. Characters the charset cannot hold are already replaced at
                // GetBytes by the encoding's fallback.
                Encoding beforeEnc = _charsetEnc;
                Encoding afterEnc = _charsetEnc;
                byte[] beforeBytes = beforeEnc.GetBytes(_body.DisplayText);
                byte[] afterBytes = Encoding.Convert(beforeEnc, afterEnc, beforeBytes);
                string afterText = "";
                #region  Perform character code conversion of the body part
                // Only "quoted-printable" and "base64" transform the text. 7bit, 8bit and binary
                // pass the decoded text through unchanged.
                switch (_contentTransferEncoding)
                {
                    case "quoted-printable":
                        AwQuotedPrintable awQuotedPrintable = new AwQuotedPrintable();
                        afterText = awQuotedPrintable.EncodeFromString(afterEnc.GetString(afterBytes), afterEnc);
                        break;
                    case "base64":
                        // Base64 works on the encoded bytes, so the charset affects the result
                        // only through afterBytes.
                        afterText = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(afterBytes);
                        break;
                    default:
                        afterText = afterEnc.GetString(afterBytes);
                        break;
                }
                #endregion
                // This runs after the transfer encoding, so it works on the encoded text that is
                // actually sent.
                afterText = AwMessageProcessing.ConvertToDoubleDotStart(afterText);
                bodyText.Append(afterText);
            }
            else
            {
                // The multipart body is a preamble line and a blank line, then each part preceded
                // by "--" plus the boundary, then a closing "--boundary--". With boundary "b" and
                // one part "P", the body ends "--b\r\nP\r\n--b--\r\n".
                bodyText.Append("This is a multi-part message in MIME format." + CRLF);
                bodyText.Append(CRLF);
                for (int i = 0; i < _body.PartMessages.Length; i++)
                {
                    bodyText.Append("--" + boundary + CRLF);
                    bodyText.Append(_body.PartMessages[i] + CRLF);
                }
                bodyText.Append("--" + boundary + "--" + CRLF);
            }

            #endregion

            // Every header line already ends in CRLF, so this extra CRLF makes the empty line that
            // separates header from body.
            return headerText.ToString() + CRLF + bodyText.ToString();
        }

        #endregion

    }

}
