/*
 * Queues dictionary keys that lack a translation and posts each one as JSON to a remote endpoint
 * from a background loop. Callers push keys onto one of two stacks, and the constructor used
 * starts the single loop that drains one of them: the two-argument form drains the per-culture
 * stack, the three-argument form drains the plain stack using the stored Culture. Each loop pops a
 * key under lock, skips it if its description is empty, and uploads a serialized
 * CreateDictionaryEntryCommand with the stored token.
 */
using Lanletia.QuavaTia.Dictionary.Libraries.Models.DTOs;
using Lanletia.GalveTor.Shared.Libraries;
using Lanletia.Shared.Libraries.Helpers;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace Lanletia.QuavaTia.Dictionary.Libraries.Services
{
    public class PostDictionaryEntriesService
    {
        private readonly string EndpointAddress;
        private readonly string AuthenticationToken;
        /// <summary>
        /// Set only by the three-argument constructor; it is the culture sent for every entry taken
        /// from the plain stack.
        /// </summary>
        private readonly string Culture;
        /// <summary>
        /// Stacks make the most recently pushed key go out first; they are filled by callers and
        /// drained by the background loop on another thread, so each is only touched under its
        /// own lock.
        /// </summary>
        private Stack<StringHelper> missingTranslations { get; set; } = new Stack<StringHelper>();
        private Stack<TraducaoHelper> missingTranslationsByCulture { get; set; } = new Stack<TraducaoHelper>();

        /// <summary>
        /// Services that'll be used to push into the dictionary new translations not present in the db
        /// </summary>
        /// <param name="endpointAddress">Endpoint of the API</param>
        /// <param name="authenticationToken">Authorization token</param>

        public PostDictionaryEntriesService(string endpointAddress, string authenticationToken)
        {
            this.EndpointAddress = endpointAddress;
            this.AuthenticationToken = authenticationToken;
            // Starts the loop for the per-culture stack only; keys pushed through PushTranslation
            // are not drained by this instance.
            new Task(() => SendMissingTranslationsByCulture()).Start();
        }

        /// <summary>
        /// Services that'll be used to push into the dictionary new translations not present in the db
        /// </summary>
        /// <param name="endpointAddress">Endpoint of the API</param>
        /// <param name="authenticationToken">Authorization token</param>
        /// <param name="culture">Cultura</param>

        public PostDictionaryEntriesService(string endpointAddress, string authenticationToken, string culture)
        {
            this.EndpointAddress = endpointAddress;
            this.AuthenticationToken = authenticationToken;
            this.Culture = culture;
            // Starts the loop for the plain stack, whose entries are all posted with the culture
            // given here.
            new Task(() => SendMissingTranslations()).Start();
        }

        public void PushTranslation(string key)
        {
            this.PushTranslation(key, string.Empty);
        }

        public void PushTranslation(string key, string origem)
        {
            // Locking the stack itself keeps this push from interleaving with a pop in the
            // background loop.
            lock (missingTranslations)
                missingTranslations.Push(new StringHelper(origem, key));
        }

        public void PushTranslationByCulture(string key, string cultura)
        {
            this.PushTranslationByCulture(key, string.Empty, cultura);
        }

        public void PushTranslationByCulture(string key, string origem, string cultura)
        {
            lock (missingTranslationsByCulture)
                missingTranslationsByCulture.Push(new TraducaoHelper(origem, key, cultura));
        }

        /// <summary>
        /// Runs forever on the task started by the constructor: while keys remain it posts them
        /// back to back, and only when the stack is empty does it wait 30 seconds before checking
        /// again. A failed post is logged and that key is dropped, not pushed back.
        /// </summary>
        private void SendMissingTranslations()
        {
            while (true)
            {
                StringHelper key = null;
                lock (missingTranslations)
                    if (missingTranslations.Count > 0 && missingTranslations.Peek() != null)
                        key = missingTranslations.Pop();

                if (key != null)
                {
                    // Keys with a null or empty description are discarded and the next one is
                    // taken at once, without sleeping.
                    if (string.IsNullOrEmpty(key.Description))
                        continue;

                    try
                    {
                        // Description is sent as the new key and Identifier as its origin.
                        PostDictionaryEntry(key.Description, key.Identifier);
                    }
                    catch (Exception exc)
                    {
                        exc.LogSystemError();
                    }

                    continue;
                }

                Thread.Sleep(30000);
            }
        }

        /// <summary>
        /// Same cycle as SendMissingTranslations, but each item carries its own culture instead of
        /// using the Culture field.
        /// </summary>
        private void SendMissingTranslationsByCulture()
        {
            while (true)
            {
                TraducaoHelper key = null;
                lock (missingTranslationsByCulture)
                    if (missingTranslationsByCulture.Count > 0 && missingTranslationsByCulture.Peek() != null)
                        key = missingTranslationsByCulture.Pop();

                if (key != null)
                {
                    if (string.IsNullOrEmpty(key.Description))
                        continue;

                    try
                    {
                        PostDictionaryEntryByCulture(key.Description, key.Identifier, key.Cultura);
                    }
                    catch (Exception exc)
                    {
                        exc.LogSystemError();
                    }

                    continue;
                }

                Thread.Sleep(30000);
            }
        }

        /// <summary>
        /// Builds the command from the stored Culture, the key and its origin, serializes it with
        /// Json.NET and posts the UTF-8 bytes to EndpointAddress.
        /// </summary>
        private void PostDictionaryEntry(string newKey, string origem)
        {
            string json = JsonConvert.SerializeObject(
                new CreateDictionaryEntryCommand(Culture, newKey, origem)
            );

            using (var client = new WebClient())
            {
                client.Headers[HttpRequestHeader.ContentType] = "application/json; charset=utf-8";
                client.Headers.Add("Authorization", AuthenticationToken);

                // UploadDataAsync starts the POST and returns without waiting for the response, so
                // the loop moves on to the next key straight away.
                client.UploadDataAsync(new Uri(EndpointAddress), "POST", (Encoding.UTF8.GetBytes(json)));
            }
        }

        private void PostDictionaryEntryByCulture(string newKey, string origem, string cultura)
        {
            string json = JsonConvert.SerializeObject(
                new CreateDictionaryEntryCommand(cultura, newKey, origem)
            );

            using (var client = new WebClient())
            {
                client.Headers[HttpRequestHeader.ContentType] = "application/json; charset=utf-8";
                client.Headers.Add("Authorization", AuthenticationToken);

                client.UploadDataAsync(new Uri(EndpointAddress), "POST", (Encoding.UTF8.GetBytes(json)));
            }
        }

        /// <summary>
        /// Adds a culture to a StringHelper so each per-culture item keeps its own target language
        /// while it sits on the stack.
        /// </summary>
        private class TraducaoHelper : StringHelper
        {
            public TraducaoHelper(string origem, string identificador, string cultura) : base(origem, identificador)
            {
                Cultura = cultura;
            }

            public string Cultura { get; set; }
        }
    }
}
