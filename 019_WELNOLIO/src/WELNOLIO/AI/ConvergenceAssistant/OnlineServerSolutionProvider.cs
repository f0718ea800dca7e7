/*
 * Sends a convergence request to a remote estimate service over HTTP and returns its answer, while
 * GetPhaseEnvelope always returns null. The request is serialized to JSON, compressed, URL-encoded
 * and placed in the query string of a blocking GET.
 */
using System.Net.Http;
using System.Runtime.InteropServices.ComTypes;
using System.Web;
using WELNOLIO.AI.ConvergenceAssistant.Classes;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class OnlineServerSolutionProvider : WELNOLIO.Interfaces.IAIAssistedSolutionProvider
    {
        public static void Initialize()
        {
            // Do nothing on Initialize
        }

        public WELNOLIO.Interfaces.IPhaseEnvelopeResult GetPhaseEnvelope(WELNOLIO.Interfaces.IPhaseEnvelopeRequest request)
        {
            return null;
        }

        public WELNOLIO.Interfaces.IConvergenceHelperResponse GetSolutionEstimate(WELNOLIO.Interfaces.IConvergenceHelperRequest request)
        {
            // Starting from an empty response means the method returns that object, not null, when
            // the URL is too long or the server reports failure.
            WELNOLIO.Interfaces.IConvergenceHelperResponse result = new ConvergenceHelperResponse();

            var str = Newtonsoft.Json.JsonConvert.SerializeObject(request);

            str = StringCompressor.CompressString(str);

            str = HttpUtility.UrlEncode(str);

            var endpoint = "https://localhost:7182" + $"/getestimate?key=YOUR-API-KEY&instance_id=&data=" + str;

            // The request is only sent when the whole URL stays under 8000 characters; larger
            // requests fall back to the empty response.
            if (endpoint.Length < 8000){
                HttpClientHandler handler = new HttpClientHandler
                {
                    AllowAutoRedirect = true,
                    AutomaticDecompression = System.Net.DecompressionMethods.GZip,
                    ClientCertificateOptions = ClientCertificateOption.Automatic
                };

                HttpClient httpClient = new HttpClient(handler);

                // GetResult blocks the calling thread until the server answers.
                var task = httpClient.GetAsync(endpoint);

                var msg = task.GetAwaiter().GetResult();

                var ok = msg.IsSuccessStatusCode;

                // A good answer carries the estimate as JSON (an empty 204 body gives null: the empty response stays).
                if (ok) result = Newtonsoft.Json.JsonConvert.DeserializeObject<ConvergenceHelperResponse>(msg.Content.ReadAsStringAsync().GetAwaiter().GetResult()) ?? result;
            }

            return result;
        }
    }
}
