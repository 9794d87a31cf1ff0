/*
 * Fetches one JSON file over HTTP with a bearer authorization header and writes either its body or
 * an error description to the console. Nothing is returned, and failures are printed rather than
 * thrown.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;
namespace DorriTra
{
    public class GitHubFileDownloader
    {
        private const string GitHubApiUrl = "https://raw.githubusercontent.com/example-owner/Auth/main/DorriTra.json";
        private const string PersonalAccessToken = "<GITHUB_ACCESS_TOKEN>";
        public async Task DownloadFileAsync()
        {
            // A new client is created and disposed on every call.
            using (HttpClient client = new HttpClient())
            {
                try
                {
                    // Added to the client's default headers, so the GET below sends it.
                    client.DefaultRequestHeaders.Add("Authorization", string.Format("Bearer {0}", PersonalAccessToken));
                    HttpResponseMessage response = await client.GetAsync(GitHubApiUrl);
                    if (response.IsSuccessStatusCode)
                    {
                        string data = await response.Content.ReadAsStringAsync();
                        Console.WriteLine(data);
                    }
                    else
                    {
                        // A non-success status prints the code and reason phrase instead of the
                        // body.
                        Console.WriteLine(string.Format("Error: {0} - {1}", response.StatusCode, response.ReasonPhrase));
                    }
                }
                catch (Exception ex)
                {
                    // Exceptions from sending or reading are printed here, so the returned task
                    // does not fault.
                    Console.WriteLine(string.Format("Error: {0}", ex.Message));
                }
            }
        }
    }
}
