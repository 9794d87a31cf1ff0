using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Net.Http;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
namespace DorriTra
{
    public class GitHubFileDownloader
    {
        private const string GitHubApiUrl = "https://raw.githubusercontent.com/example-owner/Auth/main/DorriTra.json";
        private const string PersonalAccessToken = "<GITHUB_ACCESS_TOKEN>";
        public async Task DownloadFileAsync()
        {
            try
            {
                HttpClient client = new HttpClient();
                try
                {
                    client.DefaultRequestHeaders.Add("Authorization", string.Format("Bearer {0}", PersonalAccessToken));
                    HttpResponseMessage response = await client.GetAsync(GitHubApiUrl);
                    // Non-success statuses do not throw; they are only printed, so callers cannot
                    // tell success from failure.
                    if (response.IsSuccessStatusCode)
                    {
                        string data = await response.Content.ReadAsStringAsync();
                        Console.WriteLine(data);
                    }
                    else
                    {
                        Console.WriteLine(string.Format("Error: {0} - {1}", response.StatusCode, response.ReasonPhrase));
                    }
                }
                catch (Exception ex)
                {
                    // Records the exception in the Visual Basic Err state, then clears it after
                    // printing, so no error state outlives this handler.
                    ProjectData.SetProjectError(ex);
                    Exception ex2 = ex;
                    Console.WriteLine(string.Format("Error: {0}", ex2.Message));
                    ProjectData.ClearProjectError();
                }
                finally
                {
                    // A fresh client per call, disposed here even when the request fails.
                    if (client != null)
                    {
                        client.Dispose();
                    }
                }
            }
            catch (Exception ex3)
            {
                // Catches only what escapes the inner block, such as a failure creating the
                // client; it is rethrown to the caller unchanged.
                ProjectData.SetProjectError(ex3);
                ProjectData.ClearProjectError();
                throw;
            }
        }
    }
}
