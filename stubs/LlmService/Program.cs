// Stand-in for the large-language-model chat service that the AI helpers call (OpenAI, Azure OpenAI, Ollama): a plain HTTP
// server on 127.0.0.1. No model is rebuilt: the answer is made from the request's own text - the last user message in upper
// case, after the system prompt in brackets ("[<system prompt>] <USER TEXT>") - so a caller sees what it sent come back changed.
//   POST /v1/chat/completions, /chat/completions, /openai/deployments/{deployment}/chat/completions   OpenAI / Azure OpenAI
//   POST /api/chat                                                                                     Ollama
// With "stream": true the answer goes out in the service's streaming form (OpenAI: server-sent events; Ollama: JSON lines).
// Usage: dotnet LlmService.dll --port 14390   (prints "listening"); bash stubs/LlmService/run.sh start|stop.
using System.Text.Json;
using System.Text.Json.Nodes;

int port = 14390;
for (int i = 0; i + 1 < args.Length; i++) if (args[i] == "--port") port = int.Parse(args[i + 1]);

var builder = WebApplication.CreateSlimBuilder();
builder.Logging.ClearProviders();
builder.WebHost.UseUrls($"http://127.0.0.1:{port}");
var app = builder.Build();

app.MapPost("/v1/chat/completions", OpenAi);
app.MapPost("/chat/completions", OpenAi);
app.MapPost("/openai/deployments/{deployment}/chat/completions", OpenAi);
app.MapPost("/api/chat", Ollama);

app.Lifetime.ApplicationStarted.Register(() => Console.WriteLine($"LLM service stand-in listening on 127.0.0.1:{port}"));
app.Run();

// Text of a message: a plain string, or the "text" parts of a list of content parts.
static string Text(JsonNode content) => content switch
{
    JsonValue v => v.GetValue<string>(),
    JsonArray parts => string.Concat(parts.Select(p => (string)p?["text"] ?? "")),
    _ => ""
};

// The answer made from the request's messages, and whether the caller asked for a stream.
static (string answer, string model, bool stream) Answer(JsonNode request, string model = null)
{
    var messages = request?["messages"]?.AsArray() ?? new JsonArray();
    string Last(string role) => messages.LastOrDefault(m => (string)m?["role"] == role) is JsonNode m ? Text(m["content"]) : null;
    var system = Last("system") ?? Last("developer");
    var user = Last("user") ?? "";
    var answer = (string.IsNullOrEmpty(system) ? "" : $"[{system}] ") + user.ToUpperInvariant();
    return (answer, model ?? (string)request?["model"] ?? "stand-in", (bool?)request?["stream"] ?? false);
}

static async Task OpenAi(HttpContext http, string deployment = null)
{
    var (answer, model, stream) = Answer(await JsonNode.ParseAsync(http.Request.Body), deployment);
    var id = "chatcmpl-" + Guid.NewGuid().ToString("N");
    var created = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
    JsonObject Choice(string key, JsonObject message, string finish) => new() { ["index"] = 0, [key] = message, ["finish_reason"] = finish, ["logprobs"] = null };
    var usage = new JsonObject { ["prompt_tokens"] = 0, ["completion_tokens"] = answer.Split(' ').Length, ["total_tokens"] = answer.Split(' ').Length };
    if (!stream)
    {
        await http.Response.WriteAsJsonAsync(new JsonObject
        {
            ["id"] = id, ["object"] = "chat.completion", ["created"] = created, ["model"] = model,
            ["choices"] = new JsonArray(Choice("message", new JsonObject { ["role"] = "assistant", ["content"] = answer, ["refusal"] = null }, "stop")),
            ["usage"] = usage
        });
        return;
    }
    http.Response.ContentType = "text/event-stream";
    JsonObject Chunk(JsonObject delta, string finish) => new()
    {
        ["id"] = id, ["object"] = "chat.completion.chunk", ["created"] = created, ["model"] = model, ["choices"] = new JsonArray(Choice("delta", delta, finish))
    };
    await http.Response.WriteAsync($"data: {Chunk(new JsonObject { ["role"] = "assistant", ["content"] = answer }, null).ToJsonString()}\n\n");
    await http.Response.WriteAsync($"data: {Chunk(new JsonObject(), "stop").ToJsonString()}\n\ndata: [DONE]\n\n");
}

static async Task Ollama(HttpContext http)
{
    var request = await JsonNode.ParseAsync(http.Request.Body);
    var (answer, model, _) = Answer(request);
    JsonObject Reply(string content, bool done)
    {
        var reply = new JsonObject
        {
            ["model"] = model, ["created_at"] = DateTime.UtcNow.ToString("o"),
            ["message"] = new JsonObject { ["role"] = "assistant", ["content"] = content }, ["done"] = done
        };
        if (done) { reply["done_reason"] = "stop"; reply["prompt_eval_count"] = 0; reply["eval_count"] = answer.Split(' ').Length; }
        return reply;
    }
    // Ollama streams unless the request says "stream": false: one JSON object a line, the last one "done".
    if ((bool?)request?["stream"] ?? true)
    {
        http.Response.ContentType = "application/x-ndjson";
        await http.Response.WriteAsync(Reply(answer, false).ToJsonString() + "\n" + Reply("", true).ToJsonString() + "\n");
        return;
    }
    await http.Response.WriteAsJsonAsync(Reply(answer, true));
}
