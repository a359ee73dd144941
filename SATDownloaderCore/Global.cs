/*
 * Holds the connection strings and project identity handed to other classes; ProjectId names the
 * per-project lock file used in CancelledVerification.
 */
namespace SATDownloaderCore.Classes
{
    public class Global
    {
        public string EbookConnectionString { get; set; }
        public string PasswordConnectionString { get; set; }
        public string ProjectName { get; set; }
        public int ProjectId { get; set; }
    }
}
