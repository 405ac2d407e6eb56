using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Text;

namespace Telsano.Setting
{

    /// <summary>
    /// Class taking Exe's INI file
    /// </summary>
    public class AwIni
    {

        #region  Private fields

        private string _fileName;

        #endregion

        #region  Import API

        [DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileString", CharSet = CharSet.Ansi)]
        private static extern int apiGetPrivateProfileString(string lpAppName, string lpKeyName, string lpDefault,
                                                             StringBuilder lpReturnedString, int nSize, string lpFileName);

        [DllImport("kernel32.dll", EntryPoint = "WritePrivateProfileString", CharSet = CharSet.Ansi)]
        private static extern int apiWritePrivateProfileString(string lpAppName, string lpKeyName, string lpString, string lpFileName);

        #endregion

        #region  Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="fileName">Path of INI file</param>
        public AwIni(string fileName)
        {
            _fileName = fileName;
        }

        /// <summary>
        /// Constructor(If no argument is attached, the path will be "folder of exe file" + "\" + product name + ".ini")
        /// </summary>
        public AwIni()
        {
            _fileName = Application.StartupPath + "\\" + Application.ProductName + ".ini";
        }

        #endregion

        #region  Public methods

        /// <summary>
        /// Obtains the value of the specified entry
        /// </summary>
        /// <param name="section">section</param>
        /// <param name="key">entry</param>
        /// <param name="defaultValue">default value</param>
        /// <returns>Value</returns>
        public string GetValue(string section, string key, string defaultValue)
        {
            int size = 256;
            StringBuilder returnedString = new StringBuilder(size);
            int length = apiGetPrivateProfileString(section, key, defaultValue, returnedString, size, _fileName);
            while (length >= size - 2)
            {
                size *= 2;
                returnedString = new StringBuilder(size);
                length = apiGetPrivateProfileString(section, key, defaultValue, returnedString, size, _fileName);
            }
            return returnedString.ToString();
        }

        /// <summary>
        /// Writes a value to the specified entry
        /// </summary>
        /// <param name="section">section</param>
        /// <param name="key">entry</param>
        /// <param name="value">Value</param>
        public void WriteValue(string section, string key, string value)
        {
            if (value == "")
            {
                apiWritePrivateProfileString(section, key, "", _fileName);
            }
            else
            {
                value = value.Trim();
                apiWritePrivateProfileString(section, key, value, _fileName);
            }
        }

        #endregion

    }

}
