// Stand-in for the outside updater client: a manifest of key=value lines fetched over HTTP, a package downloaded to a staging file, backups cleaned, texts untranslated.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace Geostru.Updater
{
    public class DownloadProgress
    {
        public DownloadProgress(long received, long total) { BytesReceived = received; TotalBytes = total; }
        public long BytesReceived { get; }
        public long TotalBytes { get; }
    }

    public class UpdateManifest
    {
        public string Version { get; set; } = "";
        public string PackageUrl { get; set; } = "";
        public bool RequiresSetupReinstall { get; set; }
        public string SetupUrl { get; set; } = "";

        /// <summary>Reads "key=value" lines (Version, PackageUrl, RequiresSetupReinstall, SetupUrl).</summary>
        public static UpdateManifest Parse(string text)
        {
            var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var line in (text ?? "").Split('\n'))
            {
                int eq = line.IndexOf('=');
                if (eq > 0) values[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
            }
            string v;
            var m = new UpdateManifest();
            if (values.TryGetValue("Version", out v)) m.Version = v;
            if (values.TryGetValue("PackageUrl", out v)) m.PackageUrl = v;
            if (values.TryGetValue("SetupUrl", out v)) m.SetupUrl = v;
            if (values.TryGetValue("RequiresSetupReinstall", out v)) m.RequiresSetupReinstall = string.Equals(v, "true", StringComparison.OrdinalIgnoreCase);
            return m;
        }
    }

    public class UpdaterClient
    {
        private readonly HttpClient _http;
        private readonly string _baseUrl, _product;

        public UpdaterClient(HttpClient http, string baseUrl, string productName)
        {
            _http = http;
            _baseUrl = (baseUrl ?? "").TrimEnd('/');
            _product = productName;
        }

        public string ManifestUrl(string version) { return _baseUrl + "/" + _product + "/" + version + "/manifest.txt"; }

        public async Task<UpdateManifest> FetchManifestAsync(string version, CancellationToken ct)
        {
            using (var r = await _http.GetAsync(ManifestUrl(version), ct).ConfigureAwait(false))
            {
                r.EnsureSuccessStatusCode();
                return UpdateManifest.Parse(await r.Content.ReadAsStringAsync().ConfigureAwait(false));
            }
        }

        /// <summary>Downloads the manifest's package to the staging file, reporting the bytes received.</summary>
        public async Task DownloadStagingAsync(UpdateManifest manifest, string stagingPath, IProgress<DownloadProgress> progress, CancellationToken ct)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(stagingPath)));
            using (var r = await _http.GetAsync(manifest.PackageUrl, HttpCompletionOption.ResponseHeadersRead, ct).ConfigureAwait(false))
            {
                r.EnsureSuccessStatusCode();
                long total = r.Content.Headers.ContentLength ?? -1, done = 0;
                using (var src = await r.Content.ReadAsStreamAsync().ConfigureAwait(false))
                using (var dst = File.Create(stagingPath))
                {
                    var buf = new byte[81920];
                    int n;
                    while ((n = await src.ReadAsync(buf, 0, buf.Length, ct).ConfigureAwait(false)) > 0)
                    {
                        await dst.WriteAsync(buf, 0, n, ct).ConfigureAwait(false);
                        done += n;
                        progress?.Report(new DownloadProgress(done, total));
                    }
                }
            }
        }
    }

    public static class Swapper
    {
        /// <summary>Deletes the backups (*.bak) that a previous update left in the install folder.</summary>
        public static void CleanupBackups(string installDir)
        {
            if (string.IsNullOrEmpty(installDir) || !Directory.Exists(installDir)) return;
            foreach (var f in Directory.GetFiles(installDir, "*.bak"))
                try { File.Delete(f); } catch (IOException) { } catch (UnauthorizedAccessException) { }
        }
    }

    public static class UpdaterStrings
    {
        /// <summary>No translation table ships: the text stays as given.</summary>
        public static string Tr(string text, string language) { return text; }
    }
}
