/*
 * Static helpers for reading and building Internet mail text. They split header fields into name
 * and value, decode RFC 2047 encoded words and RFC 2231 parameter segments, and build encoded,
 * folded header fields, parameters and address lists. The field and parameter encoders follow one
 * pattern: a value that IsPureAllowedAscii accepts is returned unchanged. Otherwise the value is
 * cut into chunks whose byte count in the target charset fits a per-line budget derived from
 * LINE_LEN_MAX, and each chunk becomes one encoded word on its own folded line.
 * ConvertToFoldedEncodedAddressFieldValue builds on ConvertToAddressArray and
 * ConvertToFoldedEncodedField, and GetFieldValue and the first branch of GetParameterValue finish
 * with ConvertToUnfoldedDecodedTextForEncodingBQ. Other helpers add or remove SMTP dot-stuffing,
 * turn HTML into plain text, encode a file as Base64 or quoted-printable, and strip trailing
 * CRLFs; none of them share state, so calls need no order.
 */
using System;
using System.Text.RegularExpressions;
using System.Text;
using System.IO;
using System.Web;
using Telsano.ExEncoding;

namespace Telsano.Mail
{
	/// <summary>
	/// Class that is process relevant to a mail message.
	/// </summary>
	public class AwMessageProcessing
	{
		/// <summary>
		/// fold char.(RFC822)
		/// </summary>
		private const string CRLF = "\r\n";

		/// <summary>
		/// MIME's unit the maximum length. (RFC2047)
		/// </summary>
		private const int LINE_LEN_MAX = 78;

		/// <summary>
		/// Private and empty, so the class cannot be instantiated and every member is reached
		/// statically.
		/// </summary>
		private AwMessageProcessing()
		{
		}
				
		/// <summary>
		/// Get field name.
		/// </summary>
		/// <param name="field">field string.</param>
		/// <returns>Field name.</returns>
		public static string GetFieldName(string field)
		{
			// Returns the text before the first colon, untrimmed, or an empty string when the
			// field has no colon; for example, "Subject: Hi" gives "Subject".
			string ret = "";
			int separaterPos = field.IndexOf(":");
			
			if(0 <= separaterPos)
			{
				ret = field.Substring(0, separaterPos);
			}
			return ret;
		}

		/// <summary>
		/// Get field value.
		/// </summary>
		/// <param name="field">field string.</param>
		/// <returns>Field value.</returns>
		public static string GetFieldValue(string field)
		{
			// Takes everything after the first colon, trims it, and then decodes any encoded words
			// in it; with no colon the result is an empty string.
			string ret = "";
			int separaterPos = field.IndexOf(":");
			
			if(0 <= separaterPos)
			{
				ret = field.Substring(separaterPos + 1).Trim();
			}
			ret = ConvertToUnfoldedDecodedTextForEncodingBQ(ret);
			return ret;
		}

		/// <summary>
		/// Get parameter value from field.
		/// </summary>
		/// <param name="field">Field text.</param>
		/// <param name="parameterName">Parameter name.</param>
		/// <returns>Parameter value.</returns>
		public static string GetParameterValue(string field,string parameterName)
		{
			string ret;

			//--- Has Encoded-Word-B Q.
			string regex = "(?i)" + parameterName + @"\s*=\s*((""(.|\n)+?"")|([^;]+))";
			// The pattern looks for the parameter name, optional whitespace and '=', followed by
			// either a double-quoted value, which may span line breaks, or a run of characters up
			// to the next semicolon. The leading (?i) makes the name case-insensitive.
			Regex reg = new Regex(regex);
			Match m = reg.Match(field);
			if(m.Success)
			{
				// Captures[0] holds the whole match, such as 'charset="utf-8"'. The value is the
				// part after its first '=', stripped of whitespace and surrounding quotes before
				// encoded words are decoded.
				string src = m.Captures[0].Value;
				string parameterValue ="";
				int pos = src.IndexOf("=") + 1;
				
				if(0 <= pos)
				{
					parameterValue = src.Substring(pos).Trim();
					parameterValue = parameterValue.Trim(new char[]{'"'});
				}
				ret = ConvertToUnfoldedDecodedTextForEncodingBQ(parameterValue);
			}
				//--- Has not Encoded-Word-B Q. (RFC2231)
			else
			{
				// No plain 'name=' form was found, so this looks for RFC 2231 segments such as
				// 'filename*0*=...'. Each match stops before a semicolon or line break, and all
				// segments are joined with spaces in the order they appear.
				regex = "(?i)" + parameterName + @"\*[^;\r\n]+";
				reg = new Regex(regex);
				MatchCollection mc = reg.Matches(field);
				string param2231 = "";
				for(int i=0;i<mc.Count;i++)
				{
					param2231 = param2231 + mc[i].Value + " ";
				}
				param2231 = param2231.Trim();
				
				if(0 < mc.Count)
				{
					// Splitting on 'name...=' removes each segment's name and index and keeps only
					// the values, which are trimmed and concatenated. For example,
					// "filename*0*=utf-8''%E3%81 filename*1*=%82" becomes "utf-8''%E3%81%82".
					regex = "(?i)" + parameterName + @".+?=";
					reg = new Regex(regex);
					string[] dellist = reg.Split(param2231);

					string src = "";
					for(int i=0;i<dellist.Length;i++)
					{
						if(dellist[i] != "")
						{
							dellist[i] = dellist[i].Trim();
							src += dellist[i];
						}
					}

					// An extended value has the form charset'language'text. The first piece is
					// taken as the charset and the last as the percent-encoded text. Without an
					// apostrophe, the concatenated value is returned as it is.
					string[] dellist2 = src.Split(new char[]{'\''});
					
					if(1 < dellist2.Length)
					{
						string charset = dellist2[0];
						string srcText = dellist2[dellist2.Length-1];

						byte[] srcBytes = new byte[srcText.Length];	// bytes length same as char's length.
						int iFrom = 0;
						int iTo = 0;
						// Each %XX triple becomes one byte and every other character is stored as
						// its own code, so iTo ends as the real byte count; the example above
						// gives the three bytes E3 81 82.
						while(iFrom < srcText.Length)
						{
							if(srcText.Substring(iFrom,1) == "%")
							{
								srcBytes[iTo] = System.Convert.ToByte(srcText.Substring(iFrom+1,2),16);
								iTo ++;
								iFrom +=3;
							}
							else
							{
								string theChar = srcText.Substring(iFrom,1);
								srcBytes[iTo] =System.Convert.ToByte(Char.Parse(theChar));
								iTo ++;
								iFrom++;
							}
						}

						// Encoding.GetEncoding throws for a charset name it does not recognise.
						Encoding enc = Encoding.GetEncoding(charset);

						byte[] srcBytesForDecode = new byte[iTo];
						Array.Copy(srcBytes,0,srcBytesForDecode,0,iTo);

						ret = enc.GetString(srcBytesForDecode);
					}
					else
					{
						ret = src;
					}
				}
				else
				{
					ret = "";
				}
			}
			// Both branches end here, so any result loses its outer whitespace and double quotes
			// once more.
			ret = ret.Trim();
			ret = ret.Trim(new char[]{'"'});
			
			return ret;
		}

				
		/// <summary>
		/// Convert to folded and encoded text for header-field.
		/// </summary>
		/// <param name="field">Header field.</param>
		/// <param name="charsetEnc">Character set.</param>
		/// <param name="fieldEncodingType">Header-Field's encoding method.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToFoldedEncodedField(string field,Encoding charsetEnc, AwHeaderEncodingType fieldEncodingType)
		{
			string ret = "";

			string fieldName = "";
			string fieldValue = "";
			string tmpVal = "";
				
			fieldName = GetFieldName(field);

			int pos = field.IndexOf(":");
			if(0 <= pos)
			{
				fieldValue = field.Substring(pos + 1).Trim();
			}
			// Tabs become spaces before the ASCII test and before encoding.
			fieldValue = fieldValue.Replace("\t"," ");

			// A value with no character above code 127 is returned as the original field text,
			// neither encoded nor folded.
			if(IsPureAllowedAscii(fieldValue))
			{
				ret = field;
			}
			else
			{
				int normalCharCount =0;
				int firstCharCount = 0;
				switch(fieldEncodingType)
				{
					case AwHeaderEncodingType.Q:
						// Per-line byte budget for Q, where each byte may cost three characters.
						// For charset "utf-8" the budget is (78 - 15) / 3 = 21 bytes. The first
						// line also loses the field name plus one, so "Subject" leaves 21 - 8 =
						// 13.
						normalCharCount = (int)System.Math.Floor((LINE_LEN_MAX-(charsetEnc.WebName.Length+10)) / 3.0);
						firstCharCount = normalCharCount - (fieldName.Length + 1);
						break;

					case AwHeaderEncodingType.B:
					default:
						// For B, three bytes become four Base64 characters. For "utf-8" this gives
						// (78 - 15) * 0.75 = 47.25, floored to 47, and the first line of "Subject"
						// gets 47 - 8 = 39.
						normalCharCount = (int)System.Math.Floor((LINE_LEN_MAX-(charsetEnc.WebName.Length+10)) * 0.75);
						firstCharCount = normalCharCount - (fieldName.Length + 1);
						break;
				}

				string[] lineArray = new string[fieldValue.Length];
				
				int thisLen = 0;
				int linePos = 0;
				int lineArrayPos = 0;
				
				for(int i=0;i<fieldValue.Length;i++)
				{
					int workLen = normalCharCount;
					if(lineArrayPos == 0)
					{
						workLen = firstCharCount;
					}
					// Grows the current chunk one character at a time and measures its bytes in
					// the target charset. When adding character i would exceed the budget, the
					// chunk ends before i and a new one starts at i. Because cuts fall between
					// characters, a multibyte character stays whole within one encoded word.
					int byteCount = charsetEnc.GetByteCount(fieldValue.Substring(linePos,i+1-linePos));
					if(workLen < byteCount)
					{
						lineArray[lineArrayPos] = fieldValue.Substring(linePos,i-linePos);
						linePos = i;
						lineArrayPos ++;
					}
				}
				// The remainder after the last cut is stored as the final chunk, so lineArrayPos
				// ends as the chunk count.
				lineArray[lineArrayPos] = fieldValue.Substring(linePos);
				lineArrayPos ++;

				thisLen = lineArrayPos;

				string converted;
				switch(fieldEncodingType)
				{
					case AwHeaderEncodingType.Q:
						for(int i=0;i<thisLen;i++)
						{
							converted = ConvertToQEncodedText(lineArray[i],charsetEnc);
							// Each chunk becomes one encoded word, preceded by a space and
							// followed by CRLF; these form the folded continuation lines.
							tmpVal += " =?"+charsetEnc.WebName+"?Q?"+converted+"?=" + CRLF;
						}
						break;

					case AwHeaderEncodingType.B:
						for(int i=0;i<thisLen;i++)
						{
							byte[] bytes = charsetEnc.GetBytes(lineArray[i]);
							converted = System.Convert.ToBase64String(bytes);
							tmpVal += " =?"+charsetEnc.WebName+"?B?"+converted+"?=" + CRLF;
						}
						break;
				}
				// Removing the final CRLF and the first leading space leaves the words separated
				// by CRLF plus a space, for example "Subject: =?utf-8?B?...?=\r\n
				// =?utf-8?B?...?=".
				tmpVal = tmpVal.TrimEnd('\n');
				tmpVal = tmpVal.TrimEnd('\r');
				tmpVal = tmpVal.Trim();
				
				ret =  fieldName + ": " + tmpVal;
			}
			return ret;
		}
		
				
		/// <summary>
		/// Convert to folded and encoded text for header-field-parameter.
		/// </summary>
		/// <param name="parameter">Parameter.</param>
		/// <param name="charsetEnc">Character set.</param>
		/// <param name="parameterEncodingType">Header-Field's encoding method.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToFoldedEncodedParameter(string parameter, Encoding charsetEnc, AwHeaderEncodingType parameterEncodingType)
		{
			string ret = "";

			string fieldName = "";
			string fieldValue = "";
			string tmpVal = "";

			// Splits at the first '='. The name keeps any leading whitespace, and the value is
			// trimmed and stripped of surrounding double quotes. Without '=', both stay empty; the
			// empty value passes the ASCII test, so the parameter is returned unchanged.
			int pos = parameter.IndexOf("=");
			if(0 <= pos)
			{
				fieldName = parameter.Substring(0,pos);
				fieldValue = parameter.Substring(pos + 1).Trim();
				fieldValue = fieldValue.Trim(new char[]{'"'});
			}
			fieldValue = fieldValue.Replace("\t"," ");

			if(IsPureAllowedAscii(fieldValue))
			{
				ret = parameter;
			}
			else
			{
				int normalCharCount =0;
				int firstCharCount = 0;
				
				switch(parameterEncodingType)
				{
					case AwHeaderEncodingType.Q:
						normalCharCount = (int)System.Math.Floor((LINE_LEN_MAX-(charsetEnc.WebName.Length+10)) / 3.0);
						firstCharCount = normalCharCount - (fieldName.Length + 1);
						break;

					case AwHeaderEncodingType.B:
					default:
						normalCharCount = (int)System.Math.Floor((LINE_LEN_MAX-(charsetEnc.WebName.Length+10)) * 0.75);
						firstCharCount = normalCharCount - (fieldName.Length + 1);
						break;

					case AwHeaderEncodingType.RFC2231:
						// RFC 2231 segments carry percent-encoded bytes at three characters each.
						// For the name "filename" (8 characters) the budget is (78 - 16) / 3 = 20
						// bytes. The first segment also carries the charset, so it loses that
						// name's length plus one: 20 - 6 = 14 for "utf-8".
						normalCharCount = (int)System.Math.Floor((LINE_LEN_MAX-(fieldName.Length+8)) / 3.0);
						firstCharCount = normalCharCount - (charsetEnc.WebName.Length + 1);
						break;
				}

				string[] lineArray = new string[fieldValue.Length];
				
				int thisLen = 0;
				int linePos = 0;
				int lineArrayPos = 0;
				
				for(int i=0;i<fieldValue.Length;i++)
				{
					int workLen = normalCharCount;
					if(lineArrayPos == 0)
					{
						workLen = firstCharCount;
					}
					int byteCount = charsetEnc.GetByteCount(fieldValue.Substring(linePos,i+1-linePos));
					if(workLen < byteCount)
					{
						lineArray[lineArrayPos] = fieldValue.Substring(linePos,i-linePos);
						linePos = i;
						lineArrayPos ++;
					}
				}
				lineArray[lineArrayPos] = fieldValue.Substring(linePos);
				lineArrayPos ++;

				thisLen = lineArrayPos;

				string converted;
				switch(parameterEncodingType)
				{
					case AwHeaderEncodingType.Q:
						for(int i=0;i<thisLen;i++)
						{
							converted = ConvertToQEncodedText(lineArray[i],charsetEnc);
							tmpVal += " =?" + charsetEnc.WebName + "?Q?" + converted + "?=" + CRLF;
						}
						tmpVal = tmpVal.TrimEnd('\n');
						tmpVal = tmpVal.TrimEnd('\r');
						tmpVal = tmpVal.Trim();
						
						// In the Q and B cases, the folded encoded words are placed inside double
						// quotes after 'name='.
						ret =  fieldName + "=\"" + tmpVal + "\"";
						break;

					case AwHeaderEncodingType.B:
						for(int i=0;i<thisLen;i++)
						{
							byte[] bytes = charsetEnc.GetBytes(lineArray[i]);
							converted = System.Convert.ToBase64String(bytes);
							tmpVal += " =?" + charsetEnc.WebName + "?B?" + converted + "?=" + CRLF;
						}
						tmpVal = tmpVal.TrimEnd('\n');
						tmpVal = tmpVal.TrimEnd('\r');
						tmpVal = tmpVal.Trim();
						
						ret =  fieldName + "=\"" + tmpVal + "\"";
						break;

					case AwHeaderEncodingType.RFC2231:
						for(int i=0;i<thisLen;i++)
						{
							byte[] bytes = charsetEnc.GetBytes(lineArray[i]);
							string seqText = "";
							for(int ii=0;ii<bytes.Length;ii++)
							{
								// Only ASCII digits and letters stay literal. Every other byte is
								// written as % plus two uppercase hex digits, so a space becomes
								// %20.
								if(48<= bytes[ii] && bytes[ii] <= 57)
								{
									seqText += (char)bytes[ii];
								}
								else if(65<= bytes[ii] && bytes[ii] <= 90)
								{
									seqText += (char)bytes[ii];
								}
								else if(97 <= bytes[ii] && bytes[ii] <= 122)
								{
									seqText += (char)bytes[ii];
								}
								else
								{
									seqText += "%" + bytes[ii].ToString("X2");
								}
							}
							// A single chunk yields name*=charset''text. Several chunks are
							// numbered from zero, for example name*0*=utf-8''%E3%81; CRLF
							// name*1*=%82. Only the first segment carries the charset, and every
							// segment except the last ends with a semicolon and CRLF.
							if(thisLen ==1)
							{
								ret = fieldName + "*=" + charsetEnc.WebName + "''" + seqText;
							}
							else
							{
								if(i == 0)
								{
									ret = fieldName + "*" + i.ToString() + "*=" + charsetEnc.WebName + "''" + seqText + ";" + CRLF;
								}
								else if(i == thisLen-1)
								{
									ret = ret + " " + fieldName + "*" + i.ToString() + "*=" + seqText;
								}
								else
								{
									ret = ret + " " + fieldName + "*" + i.ToString() + "*=" + seqText + ";" + CRLF;
								}
							}
						}
						break;
				}
			}
			
			return ret;
		}
		
				
		/// <summary>
		/// Convert to unfolded and decoded text.( only for encoding B Q )
		/// </summary>
		/// <param name="srcText">Source text.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToUnfoldedDecodedTextForEncodingBQ(string srcText)
		{
			string ret = "";
			
			//--- Remove the CRLF that lies between encoded-word-'s T A B .
			string removeRegex = @"(?i)=\?.+?\?(b|q)\?.+?\?=";
			Regex remReg = new Regex(removeRegex);
			string _tmp1 = srcText.Replace("\t"," ");
			// Tabs are turned into spaces first, so that after CRLF is replaced by a tab,
			// splitting on tabs yields the CRLF-separated lines. The lines are then concatenated
			// without their line breaks.
			_tmp1 = _tmp1.Replace(CRLF,"\t");
			string[] lines = _tmp1.Split(new char[]{'\t'});
			bool round_br_removed = false;
			for(int i=0;i<lines.Length;i++)
			{
				MatchCollection mc = remReg.Matches(lines[i]);
				// When the previous line ended with an encoded word and this one starts with a
				// space followed by an encoded word, the space is dropped, so adjacent encoded
				// words join with no whitespace. Any other line is appended whole, keeping its
				// leading space.
				if(0 < mc.Count && lines[i].StartsWith(" " + mc[0].Value))
				{
					if(round_br_removed)
					{
						ret = ret + lines[i].Substring(1);
					}
					else
					{
						ret = ret + lines[i];
					}
				}
				else
				{
					ret = ret + lines[i];
				}

				// round_br_removed records whether this line ended with an encoded word, for use
				// in the next iteration.
				if(0 < mc.Count && lines[i].EndsWith(mc[mc.Count-1].Value))
				{
					round_br_removed = true;
				}
				else
				{
					round_br_removed = false;
				}
			}
			
			//--- Decodes removes the encoded-word.
			AwQuotedPrintable qp = new AwQuotedPrintable();
			
			// Each encoded word, =?charset?B?data?= or =?charset?Q?data?=, is decoded. Splitting
			// on '?' gives '=', the charset, the encoding letter, the data and '=', so indexes 1
			// to 3 are used.
			string regex = @"(?i)=\?.+?\?(b|q)\?.+?\?=";
			Regex reg = new Regex(regex);
			MatchCollection m = reg.Matches(ret);
			for(int i=0;i<m.Count;i++)
			{
				string src = m[i].Value;
				
				string[] retArray = src.Split(new char[]{'?'});
				string charset = retArray[1];
				string encode = retArray[2];
				string srcData = retArray[3];
				string dest = "";
				// An unknown charset or malformed data throws inside the try block. The exception
				// is discarded, dest stays empty, and the encoded word is left in the text.
				try
				{
					Encoding enc = Encoding.GetEncoding(charset);
					
					switch(encode.ToLower())
					{
						case "q":
							dest = qp.DecodeToSting(srcData,enc);
							break;

						case "b":
							byte[] srcBytes = System.Convert.FromBase64String(srcData);
							dest = enc.GetString(srcBytes);
							break;
					}
				}
				catch
				{
				}
				if(dest != "")
				{
					// Replace changes every occurrence of the same encoded-word text at once, so
					// later identical matches find nothing left to replace.
					ret = ret.Replace(src,dest);
				}
			}

			return ret;
		}

				
		/// <summary>
		/// Convert from Internet mail style address field value to address text array.
		/// </summary>
		/// <param name="fieldValue">Internet mail style field.</param>
		/// <returns>Address text array.</returns>
		public static string[] ConvertToAddressArray(string fieldValue)
		{
			string[] result = null;
			// An empty input returns null rather than an empty array;
			// ConvertToFoldedEncodedAddressFieldValue checks for that.
			if(fieldValue != "")
			{
				string regexQuote = "\"(.|\\n)*?\"";
				Regex remReg = new Regex(regexQuote);
				MatchCollection mcQuote = remReg.Matches(fieldValue);
				// Before splitting, commas inside double-quoted strings are swapped for a fresh
				// GUID string, so a display name like "X, Y" is not split; the commas are restored
				// afterwards. Each entry is trimmed, and empty entries from stray commas are kept.
				string comma = Guid.NewGuid().ToString();
				for(int i=0;i<mcQuote.Count;i++)
				{
					string workForComma = mcQuote[i].Value;
					workForComma = workForComma.Replace(",",comma);
					fieldValue = fieldValue.Replace(mcQuote[i].Value,workForComma);
				}
				string[] workArray = fieldValue.Split(new char[]{','});

				for(int i=0;i<workArray.Length;i++)
				{
					string forComma = workArray[i].Trim();
					forComma = forComma.Replace(comma,",");
					workArray[i] = forComma;
				}

				result = workArray;
			}
			return result;
		}

		/// <summary>
		/// Convert to folded and encoded text for field value for address field.
		/// </summary>
		/// <param name="fieldValue">Field value.</param>
		/// <param name="charsetEnc">Character set.</param>
		/// <param name="fieldEncodingType">Header-Field's encoding method.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToFoldedEncodedAddressFieldValue(string fieldValue, Encoding charsetEnc, AwHeaderEncodingType fieldEncodingType)
		{
			string ret = "";

			// Inside quoted strings and comments, '<' and '>' are replaced by two GUID strings, so
			// the later '<.*?>' search finds only the real angle-bracket address.
			string editBR1 = System.Guid.NewGuid().ToString();
			string editBR2 = System.Guid.NewGuid().ToString();
			
			string[] addressList = ConvertToAddressArray(fieldValue);
			if(addressList == null)
			{
				addressList = new string[0];
			}
				
			// Matches from a double quote or opening parenthesis to the nearest double quote or
			// closing parenthesis, across line breaks.
			string regexQuote = @"("""+@"|\()(.|\n)*?("""+@"|\))";
			Regex remReg = new Regex(regexQuote);
			for(int i=0;i<addressList.Length;i++)
			{
				MatchCollection mc = remReg.Matches(addressList[i]);
				for(int ii=0;ii<mc.Count;ii++)
				{
					string target = mc[ii].Value;
					target = target.Replace("<",editBR1);
					target = target.Replace(">",editBR2);
					addressList[i] = addressList[i].Replace(mc[ii].Value,target);
				}
						
				string regexUsername = "<.*?>";
				Regex regUser = new Regex(regexUsername);
				Match mUser = regUser.Match(addressList[i]);
				// Handles the form 'display name <address>'. The text before the address is the
				// name; if it has a character above code 127, it is encoded as a field with an
				// empty name, and the leading ':' and space are then trimmed. Any surrounding
				// quotes are encoded along with it.
				if(mUser.Success)
				{
					string username = mUser.Value;
					
					int pos = addressList[i].IndexOf(username);
					string fieldName = addressList[i].Substring(0,pos);
					
					fieldName = fieldName.Trim();
					fieldName = fieldName.Replace(editBR1,"<");
					fieldName = fieldName.Replace(editBR2,">");
					
					if(AwMessageProcessing.IsPureAllowedAscii(fieldName) == false)
					{
						fieldName = AwMessageProcessing.ConvertToFoldedEncodedField(":"+fieldName, charsetEnc, fieldEncodingType);
						fieldName = fieldName.TrimStart(new char[]{':',' '});
					}

					// The name and address go on separate lines, joined by CRLF and a space, when
					// their lengths plus 6 exceed 78.
					if(LINE_LEN_MAX < fieldName.Length + username.Length + 6)
					{
						ret = ret + fieldName + "\r\n " + username;
					}
					else
					{
						ret = ret + fieldName + " " + username;
					}
				}
				else
				{
					string regexNote = @"\(.*?\)";
					Regex regNote = new Regex(regexNote);
					Match mNote = regNote.Match(addressList[i]);
					if(mNote.Success)
					{
						int pos = addressList[i].IndexOf(mNote.Value);
						string note;
						string mail;
						// Handles 'address (comment)' or '(comment) address'. A comment at
						// position 0 puts the address after it, otherwise before it. The comment
						// is encoded like a display name and is written after the address in both
						// cases.
						if(pos == 0)
						{
							mail = addressList[i].Substring(mNote.Value.Length).Trim();
						}
						else
						{
							mail = addressList[i].Substring(0, pos).Trim();
						}
						note = addressList[i].Substring(pos,mNote.Value.Length);
						note = note.Trim(new char[]{'(',')'});
						note = note.Replace(editBR1,"<");
						note = note.Replace(editBR2,">");

						if(AwMessageProcessing.IsPureAllowedAscii(note) == false)
						{
							note = AwMessageProcessing.ConvertToFoldedEncodedField(":"+note, charsetEnc, fieldEncodingType);
							note = note.TrimStart(new char[]{':',' '});
						}
						
						if(LINE_LEN_MAX < note.Length + mail.Length + 8)
						{
							ret = ret + mail + "\r\n (" + note + ")";
						}
						else
						{
							ret = ret + mail + " (" + note + ")";
						}
					}
					else
					{
						// Handles entries with no angle address and no comment. Each
						// space-separated word is encoded when needed, and CRLF plus a space goes
						// before a word when the line so far, plus the word, plus 6 would exceed
						// 78.
						string retLine = "";
						string[] retWords = addressList[i].Split(new char[]{' '});
						for(int ii=0;ii<retWords.Length;ii++)
						{
							if(AwMessageProcessing.IsPureAllowedAscii(retWords[ii]) == false)
							{
								retWords[ii] = AwMessageProcessing.ConvertToFoldedEncodedField(":"+retWords[ii], charsetEnc, fieldEncodingType);
								retWords[ii] = retWords[ii].TrimStart(new char[]{':',' '});
							}
							if(LINE_LEN_MAX < retLine.Length + retWords[ii].Length + 6)
							{
								retLine = retLine + "\r\n " + retWords[ii];
							}
							else
							{
								retLine = retLine + " " + retWords[ii];
							}
						}
						ret = ret + retLine.Trim();
					}
				}

				// if not last item, append delimiter.
				if(i < addressList.Length -1)
				{
					// Entries are separated by a comma, CRLF and a space, so each following
					// address starts a folded line.
					ret = ret + ",\r\n ";
				}
			}
			return ret;
		}

				
		/// <summary>
		/// Convert to Q encoded text.(RFC2047)
		/// </summary>
		/// <param name="srcText">Source text.</param>
		/// <param name="srcEnc">Source text's character set.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToQEncodedText(string srcText,Encoding srcEnc)
		{
			// convert to src enc.
			byte[] srcByte = srcEnc.GetBytes(srcText);

			// to Q encode.
			string ret = "";
			// Works on the bytes in srcEnc. ASCII digits and letters stay as they are, and every
			// other byte, including space, becomes '=' and two uppercase hex digits; for example,
			// 'é' in UTF-8 yields '=C3=A9'.
			for(int i=0;i<srcByte.Length;i++)
			{
				if(48<= srcByte[i] && srcByte[i] <= 57)			// 数字の'0'～'9' // Figures "0"~"9"
				{
					ret += (char)srcByte[i];
				}
				else if(65<= srcByte[i] && srcByte[i] <= 90)	// 大文字の'A'～'Z' // Capital letter 'A'~'Z'
				{
					ret += (char)srcByte[i];
				}
				else if(97 <= srcByte[i] && srcByte[i] <= 122)	// 小文字の'a'～'z' // Small letter 'a'~'z'
				{
					ret += (char)srcByte[i];
				}
				else		// to C0 encode.
				{
					ret += "="+srcByte[i].ToString("X2");
				}
			}
			return ret;
		}

		/// <summary>
		/// Retrieves text Internet mail date style from text.
		/// </summary>
		/// <param name="fieldValue">field value.</param>
		/// <returns>Retrieved text.</returns>
		public static string GetRfcDateValue(string fieldValue)
		{
			// The pattern is built from parts: an optional weekday and comma, a one- or two-digit
			// day, a month abbreviation, a two- or four-digit year, hh:mm with optional :ss, and
			// an optional zone. The zone is GMT, UT, JST or a signed two- or four-digit offset.
			// The leading (?i) makes the whole pattern case-insensitive.
			string regexWeekday = @"(?i)((Mon|Tue|Wed|Thu|Fri|Sat|Sun),\s+)?";
			string regexBeforemonth = @"\d{1,2}\s+";
			string regexMonth = @"(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)\s+";
			string regexYear = @"(\d{4}|\d{2})\s+";
			string regexTime = @"\d{2}:\d{2}(:\d{2})?";
			string regexTimeLocal = @"(\s+((GMT|UT|JST)|((\+|-)(\d{4}|\d{2}))))?";
			string regexFull = regexWeekday + regexBeforemonth + regexMonth + regexYear + regexTime + regexTimeLocal;
			Regex reg = new Regex(regexFull);
			Match m = reg.Match(fieldValue);

			// Returns the first match found anywhere in the value; when nothing matches,
			// Match.Value is an empty string.
			return m.Value;
		}

		/// <summary>
		/// Convert to single dot start text. (RFC2821/RFC822)
		/// </summary>
		/// <param name="srcText">Source text.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToSingleDotStart(string srcText)
		{
			string ret = srcText;

			//--  convert single dot start
			if(ret.StartsWith(".."))
			{
				// Removes dot-stuffing: a leading '..' and any '..' right after CRLF each lose one
				// dot. Lines ending in a bare LF are not recognised.
				ret = ret.Substring(1);
			}
			ret = ret.Replace(CRLF + ".." , CRLF + ".");
			
			return ret;
		}

		/// <summary>
		/// Convert to double dot start text. (RFC2821 / RFC822)
		/// </summary>
		/// <param name="srcText">Source text.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertToDoubleDotStart(string srcText)
		{
			string ret = srcText;

			// Text with no '.' at all is returned untouched, line endings included.
			if(0 <= ret.IndexOf("."))
			{
				//--  convert double dot start

				if(ret.StartsWith("."))
				{
					ret = "." + ret;
				}
				// All line endings (CRLF, bare LF and bare CR) are first unified to CR. Every CR
				// followed by '.' then gains a second dot, and CR is turned back into CRLF, so the
				// result uses CRLF throughout. A leading '.' is doubled separately, since no line
				// break precedes it.
				ret = ret.Replace(CRLF,"\r");
				ret = ret.Replace("\n","\r");
				ret = ret.Replace("\r.","\r..");
				ret = ret.Replace("\r",CRLF);
			}
			
			return ret;
		}

				
		/// <summary>
		/// Convert to normal text for send plain text-mail body.
		/// </summary>
		/// <param name="srcHTML">HTML Text.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertHtmlToNormalText(string srcHTML)
		{
			string ret = srcHTML;

			// Convert tags that does not require it.
			ret = ret.Replace(CRLF,"");
			ret = ret.Replace("\r","");
			ret = ret.Replace("\n","");
			
			string regexContinueBlank = @"\s{2,}";
			Regex regContinueBlank = new Regex(regexContinueBlank);
			ret = regContinueBlank.Replace(ret," ");

			string regexHead = @"(?i)<head>(.|\n)*?</head>";
			Regex remReg = new Regex(regexHead);
			// Head sections and HTML comments are removed before tags are collected, so their
			// inner text never reaches the output.
			ret = remReg.Replace(ret,"");
			
			string regexComment = @"<!--(.|\n)*?-->";
			Regex remComment = new Regex(regexComment);
			ret = remComment.Replace(ret,"");
			
			string regex = @"<.*?>";
			Regex reg = new Regex(regex);
			// The tag list is taken before '</td>' is replaced with a tab, so when the loop later
			// tries to remove '</td>' it finds nothing left.
			MatchCollection m = reg.Matches(ret);

			ret = ret.Replace("</td>","\t");

			for(int i=0;i<m.Count;i++)
			{
				// Only exact tag texts such as '<br>' or '</div>', compared in lowercase, become
				// CRLF. A tag with attributes or a self-closing slash falls to the default case
				// and is removed without a line break.
				switch(m[i].Value.ToLower())
				{
					case "<br>":
					case "<p>":
					case "</p>":
					case "<div>":
					case "</div>":
					case "</tr>":
					case "<li>":
						ret = ret.Replace(m[i].Value,CRLF);
						break;

					default:
						ret = ret.Replace(m[i].Value,"");
						break;
				}
			}
			
			//--- Decode
			ret = HttpUtility.HtmlDecode(ret);
			
			// Entities are decoded last, after the tags are gone, so '<' characters produced by
			// decoding are not removed as tags.
			return ret;
		}

		/// <summary>
		/// Convert to folded and encoded text for binary file.
		/// </summary>
		/// <param name="filePath">File path.</param>
		/// <param name="fileEncodingType">File encoding types.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertFileToFoldedEncodedText(string filePath,AwContentTransferEncodingType fileEncodingType)
		{
			// File not found AND return "".
			if(System.IO.File.Exists(filePath) == false)
			{
				// A missing file yields an empty string rather than an exception.
				return "";
			}

			string ret = "";
			
			byte[] srcBytes = null;

			FileStream fs;
			BinaryReader br;
			try
			{
				fs = new FileStream(filePath , FileMode.Open , FileAccess.Read);
				br = new BinaryReader(fs);
				// The whole file is read into memory in one call.
				srcBytes = br.ReadBytes((int)fs.Length);
				br.Close();
				fs.Close();
			}
			catch
			{
				fs = null;
				br = null;
				GC.Collect();
				GC.WaitForPendingFinalizers();
				// On a read error, the references are dropped, a collection is forced, and the
				// exception is rethrown.
				throw;
			}

			AwQuotedPrintable qp;
			switch(fileEncodingType)
			{
				case AwContentTransferEncodingType.Base64:
					ret = ConvertBinaryToFoldedBase64Text(srcBytes);
					break;

				case AwContentTransferEncodingType.Quoted_Printable:
					qp = new AwQuotedPrintable();
					ret = qp.EncodeFromBytes(srcBytes);
					break;

				default:
					// Any encoding type other than Base64 and Quoted_Printable throws.
					throw new Exception("Please select Base64 or Quoted-Printable.    ");
			}

			fs = null;
			br = null;
			GC.Collect();
			GC.WaitForPendingFinalizers();

			return ret;
		}

				
		/// <summary>
		/// Convert to folded and BASE64 encoded text from bytes.
		/// </summary>
		/// <param name="srcBytes">Source bytes.</param>
		/// <returns>Converted text.</returns>
		public static string ConvertBinaryToFoldedBase64Text(byte[] srcBytes)
		{
			// Base64 output is cut into lines of 76 characters joined by CRLF; for example, 100
			// bytes give 136 characters, written as 76, CRLF, then 60. When the length is an exact
			// multiple of 76, the last line also ends with CRLF. Empty input gives an empty
			// string.
			int lineLength = 76;

			string str = "";
			System.Text.StringBuilder sb = new System.Text.StringBuilder(1024 * 1024);
			
			//--- Converts, a binary array to a base64 text.
			str = System.Convert.ToBase64String(srcBytes);

			//--- Divides it by the length.
			int i = 0;
			while(i < str.Length)
			{
				int length = lineLength;
				if(str.Length - i < lineLength)
				{
					length = str.Length - i;
					sb.Append(str.Substring(i,length));
				}
				else
				{
					sb.Append(str.Substring(i,length) + CRLF);
				}
				i = i + lineLength;
			}
			return sb.ToString();
		}

				
		/// <summary>
		/// Judge, whether it is a mail address.
		/// </summary>
		/// <param name="targetText">Judged text.</param>
		/// <returns>Whether it is a mail address.</returns>
		public static bool IsMailAddress(string targetText)
		{
			bool ret =false;

			// Accepts word characters, dots and hyphens before '@', then one or more labels each
			// ending in a dot, then a final run of word characters.
			string regex = @"[\w.-]+\@([\w-]+\.)+\w+";
			Regex reg = new Regex(regex);
			Match Matches = reg.Match(targetText);
			if(Matches.Success)
			{
				// The match found is the leftmost one, so equal lengths mean the pattern covered
				// the whole text, with nothing before or after the address.
				if(Matches.Value.Length == targetText.Length)
				{
					ret = true;
				}
			}
			return ret;
		}

				
		/// <summary>
		/// Determine whether it contains only a permission ASCII character.
		/// </summary>
		/// <param name="targetText">Judged text.</param>
		/// <returns>Whether it contains only a permission ASCII character. If TRUE, it contains only a permission character.</returns>
		public static bool IsPureAllowedAscii(string targetText)
		{
			bool ret = true;

			for(int i=0;i<targetText.Length;i++)
			{
				string oneChar = targetText.Substring(i,1);
				int code = Convert.ToInt32(Char.Parse(oneChar));
				// Only characters with a code above 127 fail the test. Control characters and all
				// other ASCII characters pass, and an empty string returns true.
				if(code != (int)0 && (int)127 < code && oneChar != " ")
				{
					ret = false;
					break;
				}
			}
			return ret;
		}

		/// <summary>
		/// Vanishes CRLF from the tail end of the passed text.
		/// </summary>
		/// <param name="srcText">Original text.</param>
		/// <returns>After converting text.</returns>
		public static string TrimEndCrLf(string srcText)
		{
			string ret = srcText;
			// TrimEnd strips all trailing LFs and then all trailing CRs, and the loop repeats
			// while a CRLF remains. For example, "abc\r\n\r\n" becomes "abc\r\n\r", then
			// "abc\r\n", then "abc".
			while(ret.EndsWith(AwMessageProcessing.CRLF))
			{
				ret = ret.TrimEnd(new char[]{'\n'});
				ret = ret.TrimEnd(new char[]{'\r'});
			}
			return ret;
		}
	}
}
