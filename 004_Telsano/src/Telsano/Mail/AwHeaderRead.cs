/*
 * Parses a mail header once, in the constructor, into per-field values that the read-only
 * properties return. analyze splits the text into fields with AwMessageProcessing, stores
 * single-valued fields as the last occurrence seen, and collects To, Cc, Bcc and Received values
 * in growing arrays. It then derives charset, boundary, filename, name and the Received date from
 * the stored values, and picks CharsetEnc from the charset, falling back to the encoding given to
 * the constructor or to ASCII. GetFieldValue ignores the parsed state and splits the original text
 * again on each call.
 */
using System;
using System.Text;
using Telsano.Utility;

namespace Telsano.Mail
{
    public class AwHeaderRead
    {
        /// <summary>
        /// Received values in header order; stays null when the header has no Received field.
        /// </summary>
        private string[] _received    = null;
        /// <summary>
        /// The array as returned by ConvertToFieldArray; the Fields property hands out this same
        /// array, not a copy.
        /// </summary>
        private string[] _fields      = null;
        private string   _srcText     = "";
        private string   _from        = "";
        private string   _sender      = "";
        private string   _reply_To    = "";
        private string   _to          = "";
        private string   _cc          = "";
        private string   _bcc         = "";
        private string   _subject     = "";
        private string   _date        = "";
        private string   _message_Id  = "";
        private string   _in_Reply_To = "";
        private string   _references  = "";
        private string   _return_Path = "";

        private string   _mime_Version              = "";
        private string   _content_Type              = "";
        private string   _content_Transfer_Encoding = "";
        private string   _content_Disposition       = "";
        private string   _lastReceivedDate          = "";
        private string   _charset                   = "";
        private string   _boundary                  = "";
        private string   _filename                  = "";
        private string   _name                      = "";

        /// <summary>
        /// Fallback used when the header names no charset, or one that Encoding.GetEncoding cannot
        /// resolve.
        /// </summary>
        private System.Text.Encoding _defaultCharsetEnc = System.Text.Encoding.ASCII;
        private System.Text.Encoding _charsetEnc        = System.Text.Encoding.ASCII;

        public AwHeaderRead(string headerText)
        {
            _srcText           = headerText;
            _defaultCharsetEnc = System.Text.Encoding.ASCII;
            _charsetEnc        = System.Text.Encoding.ASCII;

            analyze();
        }

        /// <summary>
        /// defaultCharsetEnc is both the starting CharsetEnc and the fallback that analyze uses.
        /// </summary>
        public AwHeaderRead(string headerText, System.Text.Encoding defaultCharsetEnc)
        {
            _srcText           = headerText;
            _defaultCharsetEnc = defaultCharsetEnc;
            _charsetEnc        = defaultCharsetEnc;

            analyze();
        }

        public string HeaderText
        {
            get { return _srcText; }
        }

        public string From
        {
            get { return _from; }
        }

        public string Sender
        {
            get { return _sender; }
        }

        public string Reply_To
        {
            get { return _reply_To; }
        }

        public string To
        {
            get { return _to; }
        }

        public string Cc
        {
            get { return _cc; }
        }

        public string Bcc
        {
            get { return _bcc; }
        }

        public string Subject
        {
            get { return _subject; }
        }

        public string Date
        {
            get { return _date; }
        }

        public string Message_Id
        {
            get { return _message_Id; }
        }

        public string In_Reply_To
        {
            get { return _in_Reply_To; }
        }

        public string References
        {
            get { return _references; }
        }

        public string Return_Path
        {
            get { return _return_Path; }
        }

        public string[] Received
        {
            get { return _received; }
        }

        public string MIME_Version
        {
            get { return _mime_Version; }
        }

        public string Content_Type
        {
            get { return _content_Type; }
        }

        public string Content_Transfer_Encoding
        {
            get { return _content_Transfer_Encoding; }
        }

        public string Content_Disposition
        {
            get { return _content_Disposition; }
        }

        public string[] Fields
        {
            get { return _fields; }
        }

        public string LastReceivedDate
        {
            get { return _lastReceivedDate; }
        }

        public string Charset
        {
            get { return _charset; }
        }

        public string Boundary
        {
            get { return _boundary; }
        }

        public string Filename
        {
            get { return _filename; }
        }

        public string Name
        {
            get { return _name; }
        }

        public System.Text.Encoding CharsetEnc
        {
            get { return _charsetEnc; }
        }
        /// <summary>
        /// Matches names without regard to case and returns the value of the first match, or an
        /// empty string when the header or name is empty or nothing matches. Unlike analyze, which
        /// keeps the last occurrence, this keeps the first.
        /// </summary>
        public string GetFieldValue(string fieldName)
        {
            string retVal = "";

            string headerText = _srcText;

            if (headerText == "" || fieldName == "")
                return "";

            string[] fields = AwMessageProcessing.ConvertToFieldArray(headerText);
            if (fields != null)
            {
                for (int i=0; i<fields.Length; i++)
                {
                    string targetText = fields[i].Trim();
                    string targetName = AwMessageProcessing.GetFieldName(targetText);

                    // フィールド名が一致した場合
                    if (targetName.ToLower() == fieldName.ToLower())
                    {
                        retVal = AwMessageProcessing.GetFieldValue(targetText);
                        break;
                    }
                }
            }

            return retVal;
        }

        private void analyze()
        {
            // With an empty header every string property stays empty, and Fields and Received stay
            // null.
            if (_srcText == "")
                return;

            string srcHeader = _srcText;
            int iReceived = 0;
            int iTo       = 0;
            int iCc       = 0;
            int iBcc      = 0;

            // Each list starts with one empty element, so the joins below always have something to
            // join; with no To field the result is still an empty string.
            string[] toValues  = {""};
            string[] ccValues  = {""};
            string[] bccValues = {""};

            // ヘッダを要素一つずつの配列に変換
            string[] fields = AwMessageProcessing.ConvertToFieldArray(srcHeader);
            _fields = fields;

            // フィールド名、フィールド値を取得
            for (int i=0; i<fields.Length; i++)
            {
                string targetText  = fields[i].Trim();
                string targetName  = AwMessageProcessing.GetFieldName(targetText);
                string targetValue = AwMessageProcessing.GetFieldValue(targetText);

                // フィールドを判断しフィールド値を各フィールドの属性に代入
                switch (targetName.ToLower())
                {
                    // Names are compared lower-cased, so SUBJECT and Subject land in the same
                    // case; single-valued fields are overwritten, so a repeated Subject keeps its
                    // last value.
                    case "from":
                        _from = targetValue;
                        break;
                    case "sender":
                        _sender = targetValue;
                        break;
                    case "reply-to":
                        _reply_To = targetValue;
                        break;
                    case "to":
                        // Each To grows the array to the new count and writes into the last slot,
                        // so the first To overwrites the initial empty element at index 0.
                        iTo++;
                        toValues = AwArrayConvert.ConvertArrayLength(toValues, iTo);
                        toValues[iTo-1] = targetValue;
                        break;
                    case "cc":
                        iCc++;
                        ccValues = AwArrayConvert.ConvertArrayLength(ccValues, iCc);
                        ccValues[iCc-1] = targetValue;
                        break;
                    case "bcc":
                        iBcc++;
                        bccValues = AwArrayConvert.ConvertArrayLength(bccValues, iBcc);
                        bccValues[iBcc-1] = targetValue;
                        break;
                    case "subject":
                        _subject = targetValue;
                        break;
                    case "date":
                        _date = targetValue;
                        break;
                    case "message-id":
                        _message_Id = targetValue;
                        break;
                    case "in-reply-to":
                        _in_Reply_To = targetValue;
                        break;
                    case "references":
                        _references = targetValue;
                        break;
                    case "return-path":
                        _return_Path = targetValue;
                        break;
                    case "received":
                        // _received starts as null, so ConvertArrayLength receives null on the
                        // first Received field; element 0, the first Received in header order,
                        // later supplies LastReceivedDate.
                        iReceived++;
                        _received = AwArrayConvert.ConvertArrayLength(_received, iReceived);
                        _received[iReceived-1] = targetValue;
                        break;
                    case "mime-version":
                        _mime_Version = targetValue;
                        break;
                    case "content-type":
                        _content_Type = targetValue;
                        break;
                    case "content-transfer-encoding":
                        _content_Transfer_Encoding = targetValue;
                        break;
                    case "content-disposition":
                        _content_Disposition = targetValue;
                        break;
                    default:
                        break;
                }
            }

            // Receivedから日付情報を取得
            if (_received != null)
                _lastReceivedDate = AwMessageProcessing.GetRfcDateValue(_received[0]);

            // To, Cc, Bcc の各値をカンマ区切りで連結
            string targetStr = "";
            // Joins the values with ", " and strips the trailing separator. Example: To values a
            // and b give "a, b, ", Trim makes it "a, b," and TrimEnd gives "a, b"; the single
            // empty start value gives ", ", which ends as "".
            for (int i=0; i<toValues.Length; i++)
            {
                targetStr += toValues[i] + ", ";
            }
            _to = targetStr.Trim().TrimEnd(',');

            targetStr = "";
            for (int i=0; i<ccValues.Length; i++)
            {
                targetStr += ccValues[i] + ", ";
            }
            _cc = targetStr.Trim().TrimEnd(',');

            targetStr = "";
            for (int i=0; i<bccValues.Length; i++)
            {
                targetStr += bccValues[i] + ", ";
            }
            _bcc = targetStr.Trim().TrimEnd(',');

            // ヘッダ情報内の Content-Type, Content-Disposition の各値をセット
            _charset  = AwMessageProcessing.GetParameterValue(_content_Type,        "charset");
            // charset, boundary and name are read from Content-Type, while filename comes from
            // Content-Disposition.
            _boundary = AwMessageProcessing.GetParameterValue(_content_Type,        "boundary");
            _filename = AwMessageProcessing.GetParameterValue(_content_Disposition, "filename");
            _name     = AwMessageProcessing.GetParameterValue(_content_Type,        "name");

            // Charset から Encoding オブジェクトのセット
            if (_charset != "")
            {
                // An unknown charset name makes GetEncoding throw; the catch falls back to the
                // default encoding, so construction does not fail.
                try
                {
                    _charsetEnc = System.Text.Encoding.GetEncoding(_charset);
                }
                catch
                {
                    _charsetEnc = _defaultCharsetEnc;
                }
            }
            else
            {
                _charsetEnc = _defaultCharsetEnc;
            }
        }
    }
}
