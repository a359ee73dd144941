/*
 * Static helpers that extract the metadata file name from scraper output, delete files and folders
 * without throwing, and unzip archives with an error message that names the method.
 */
using SATDownloaderCore.Classes.Requests;
using System;
using System.IO;
using System.IO.Compression;
using System.Text.RegularExpressions;

namespace SATDownloaderCore.Classes
{
    public static class Functions
    {
        public static string GetMetadataFilename(string metadata_path)
        {
            // Captures the text after "[METAFILE=" up to the next "]"; e.g. "x
            // [METAFILE=C:\out\m.txt] y" gives "C:\out\m.txt", and output without the marker gives
            // an empty string.
            Match match = Regex.Match(metadata_path, "\\[METAFILE=([^\\]]*)");

            return match.Groups[1].Value;
        }

        /// <summary>
        /// Returns true when the file is deleted or already absent, and false only when an
        /// exception is caught.
        /// </summary>
        public static bool DeleteFile(string filename)
        {
            try
            {
                if (File.Exists(filename))
                {
                    File.Delete(filename);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        public static bool DeleteFolder(string directory)
        {
            try
            {
                if (Directory.Exists(directory))
                {
                    // Deletes recursively, including all contents.
                    Directory.Delete(directory, true);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        public static void DecompressZip(string source_filename, string destination_directory)
        {
            try
            {
                ZipFile.ExtractToDirectory(source_filename, destination_directory);
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception, and its message is
                // prefixed with the method name.
                throw new Exception($"DecompressZip: {ex.Message}", ex);
            }
        }

        public static void Download(IRequestInfo downloadRequestInfo)
        {
            Console.WriteLine("Ok");
        }

    }
}
