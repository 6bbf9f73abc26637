namespace AudioConverterHelper
{
    // <summary>
    // This class stores all information required for PerformULawConversion and GetProcessSettings
    // to perform conversion.
    // </summary>
    public class AudioFileItem
    {

        // Source FullFileName
        private string _SrcFile;
        // Destination FullFileName
        private string _DstFile;
        // Conversion settings
        private string _ProcessSettings;
        // Results from conversion at end of conversion
        private string _ResultMsg;
        // True if conversion was performed and succeeded
        private bool _WasConverted;

        /// <summary>
        /// Full path of the audio file to convert. PerformULawConversion requires it to be rooted
        /// and to name an existing file, not a directory.
        /// </summary>
        public string SrcFile
        {
            get
            {
                return _SrcFile;
            }

            set
            {
                _SrcFile = value;
            }
        }

        /// <summary>
        /// Full path of the wave file to write. It must be rooted and end in .wav in any letter
        /// case. A missing parent directory is created before conversion.
        /// </summary>
        public string DstFile
        {
            get
            {
                return _DstFile;
            }

            set
            {
                _DstFile = value;
            }
        }

        /// <summary>
        /// Extra options appended after the destination path on the converter command line. An
        /// empty value appends nothing.
        /// </summary>
        public string ProcessSettings
        {
            get
            {
                return _ProcessSettings;
            }

            set
            {
                _ProcessSettings = value;
            }
        }

        /// <summary>
        /// Empty after a successful conversion, otherwise the first validation error, the abort
        /// notice or the converter's trimmed error text.
        /// </summary>
        public string ResultMsg
        {
            get
            {
                return _ResultMsg;
            }

            set
            {
                _ResultMsg = value;
            }
        }

        public bool WasConverted
        {
            get
            {
                return _WasConverted;
            }

            set
            {
                _WasConverted = value;
            }
        }

        // <summary>
        // Constructor
        // </summary>
        public AudioFileItem() : this("", "", "")
        {
        }

        // <summary>
        // Constructor
        // </summary>
        // <param name="SourceFile">Source FullFileName</param>
        // <param name="DestinationFile">Destination FullFileName</param>
        public AudioFileItem(string SourceFile, string DestinationFile) : this(SourceFile, DestinationFile, "")
        {
        }

        // <summary>
        // Constructor
        // </summary>
        // <param name="SourceFile">Source FullFileName</param>
        // <param name="DestinationFile">Destination FullFileName</param>
        // <param name="ProcSettings">Conversion settings</param>
        public AudioFileItem(string SourceFile, string DestinationFile, string ProcSettings)
        {
            // Plain field assignments. Null arguments are stored as given and are only rejected
            // later by the length checks in PerformULawConversion.
            try
            {
                _SrcFile = SourceFile;
                _DstFile = DestinationFile;
                _ProcessSettings = ProcSettings;
                _ResultMsg = "";
                _WasConverted = false;
            }
            catch (System.Exception Ex)
            {
                System.Diagnostics.Trace.WriteLine(Ex.ToString());
            }
        }

    } // AudioFileItem
}
