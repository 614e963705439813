// Stand-in for the PubnubApi package (the PubNub cloud client), which is not served here: only the
// members the program calls. A published message goes, as JSON, to every client subscribed to its
// channel under the same subscribe key, in the order it was published. Clients of one process meet
// in-process; when the setting PUBNUB_BROKER_PORT (environment variable) is set, clients meet through
// a small broker on 127.0.0.1 at that port, started by the first client of this machine in its own
// process, so the admin and the station can run as two programs.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace PubnubApi
{
    public class PNConfiguration
    {
        public string SubscribeKey { get; set; }
        public string PublishKey { get; set; }
    }

    public class PNStatus
    {
        public bool Error { get; set; }
    }

    public class PNPublishResult
    {
    }

    public class PNPresenceEventResult
    {
    }

    public class PNMessageResult<T>
    {
        public T Message { get; set; }
        public string Channel { get; set; }
    }

    /// <summary>
    /// Receives every message of every channel its client subscribes to; presence and status are never raised.
    /// </summary>
    public class SubscribeCallbackExt
    {
        internal readonly Action<Pubnub, PNMessageResult<object>> OnMessage;

        public SubscribeCallbackExt(Action<Pubnub, PNMessageResult<object>> message,
            Action<Pubnub, PNPresenceEventResult> presence, Action<Pubnub, PNStatus> status)
        {
            OnMessage = message;
        }
    }

    public class PNPublishResultExt
    {
        internal readonly Action<PNPublishResult, PNStatus> Callback;

        public PNPublishResultExt(Action<PNPublishResult, PNStatus> callback)
        {
            Callback = callback;
        }
    }

    public class JsonLibrary
    {
        public T DeserializeToObject<T>(string json)
        {
            return JsonConvert.DeserializeObject<T>(json);
        }

        public string SerializeToJsonString(object o)
        {
            return JsonConvert.SerializeObject(o);
        }

        public List<object> DeserializeToListOfObject(string json)
        {
            List<object> list = new List<object>();
            foreach (JToken t in (JArray)Pubnub.Parse(json)) list.Add(Pubnub.ToMessage(t));
            return list;
        }
    }

    public class SubscribeOperation<T>
    {
        private readonly Pubnub pn;
        private readonly string op;
        private string[] channels = new string[0];

        internal SubscribeOperation(Pubnub pubnub, string operation)
        {
            pn = pubnub;
            op = operation;
        }

        public SubscribeOperation<T> Channels(string[] names)
        {
            channels = names;
            return this;
        }

        public void Execute()
        {
            foreach (string ch in channels) pn.Send(op, ch, "");
        }
    }

    public class PublishOperation
    {
        private readonly Pubnub pn;
        private string json = "null";
        private string channel;

        internal PublishOperation(Pubnub pubnub)
        {
            pn = pubnub;
        }

        public PublishOperation Message(object message)
        {
            json = JsonConvert.SerializeObject(message);
            return this;
        }

        public PublishOperation Channel(string name)
        {
            channel = name;
            return this;
        }

        public void Async(PNPublishResultExt callback)
        {
            PNStatus status = new PNStatus();
            try
            {
                pn.Send("P", channel, json);
            }
            catch (Exception)
            {
                status.Error = true;
            }
            callback.Callback(new PNPublishResult(), status);
        }
    }

    public class Pubnub
    {
        private readonly string scope;
        private readonly List<SubscribeCallbackExt> listeners = new List<SubscribeCallbackExt>();
        private readonly Queue<string[]> inbox = new Queue<string[]>();
        private bool draining;
        private readonly Action<string, string> sink;
        private readonly StreamWriter broker;

        public JsonLibrary JsonPluggableLibrary { get; private set; }

        public Pubnub(PNConfiguration config)
        {
            scope = config.SubscribeKey + "/";
            JsonPluggableLibrary = new JsonLibrary();
            sink = Deliver;
            string port = Environment.GetEnvironmentVariable("PUBNUB_BROKER_PORT");
            if (string.IsNullOrEmpty(port)) return;
            TcpClient tcp = Broker.Connect(int.Parse(port));
            broker = new StreamWriter(tcp.GetStream()) { AutoFlush = true };
            StreamReader reader = new StreamReader(tcp.GetStream());
            new Thread(() =>
            {
                string line;
                try
                {
                    while ((line = reader.ReadLine()) != null)
                    {
                        string[] f = line.Split(new[] { '\t' }, 2);
                        Deliver(f[0], f[1]);
                    }
                }
                catch (IOException) { }
            }) { IsBackground = true }.Start();
        }

        public void AddListener(SubscribeCallbackExt listener)
        {
            lock (listeners) listeners.Add(listener);
        }

        public bool RemoveListener(SubscribeCallbackExt listener)
        {
            lock (listeners) return listeners.Remove(listener);
        }

        public SubscribeOperation<T> Subscribe<T>()
        {
            return new SubscribeOperation<T>(this, "S");
        }

        public SubscribeOperation<T> Unsubscribe<T>()
        {
            return new SubscribeOperation<T>(this, "U");
        }

        public PublishOperation Publish()
        {
            return new PublishOperation(this);
        }

        /// <summary>
        /// op is S (subscribe), U (unsubscribe) or P (publish json); channels are scoped by the subscribe key.
        /// </summary>
        internal void Send(string op, string channel, string json)
        {
            if (broker != null)
            {
                lock (broker) broker.WriteLine(op + "\t" + scope + channel + "\t" + json);
                return;
            }
            Broker.Apply(op, scope + channel, json, sink);
        }

        /// <summary>
        /// Queues a message and hands the queue, in order, to the listeners on a pool thread.
        /// </summary>
        private void Deliver(string channel, string json)
        {
            lock (inbox)
            {
                inbox.Enqueue(new[] { channel, json });
                if (draining) return;
                draining = true;
            }
            ThreadPool.QueueUserWorkItem(_ =>
            {
                while (true)
                {
                    string[] m;
                    lock (inbox)
                    {
                        if (inbox.Count == 0) { draining = false; return; }
                        m = inbox.Dequeue();
                    }
                    PNMessageResult<object> result = new PNMessageResult<object>
                    {
                        Channel = m[0].Substring(scope.Length),
                        Message = ToMessage(Parse(m[1]))
                    };
                    SubscribeCallbackExt[] all;
                    lock (listeners) all = listeners.ToArray();
                    foreach (SubscribeCallbackExt l in all)
                    {
                        // A listener that throws does not keep the message from the others.
                        try { l.OnMessage(this, result); }
                        catch (Exception) { }
                    }
                }
            });
        }

        internal static JToken Parse(string json)
        {
            using (JsonTextReader r = new JsonTextReader(new StringReader(json)) { DateParseHandling = DateParseHandling.None })
                return JToken.ReadFrom(r);
        }

        /// <summary>
        /// A text or number arrives as itself; an object or array as a JToken whose ToString() is its JSON.
        /// </summary>
        internal static object ToMessage(JToken t)
        {
            JValue v = t as JValue;
            return v != null ? v.Value : t;
        }
    }

    /// <summary>
    /// The channel table of this process and, when PUBNUB_BROKER_PORT is set, the loopback broker that
    /// serves it to the clients of other processes (lines "op\tchannel\tjson" in, "channel\tjson" out).
    /// </summary>
    internal static class Broker
    {
        private static readonly Dictionary<string, List<Action<string, string>>> subscribers =
            new Dictionary<string, List<Action<string, string>>>();

        internal static void Apply(string op, string channel, string json, Action<string, string> sink)
        {
            List<Action<string, string>> list;
            Action<string, string>[] targets;
            lock (subscribers)
            {
                if (!subscribers.TryGetValue(channel, out list))
                    subscribers[channel] = list = new List<Action<string, string>>();
                if (op == "S" && !list.Contains(sink)) list.Add(sink);
                if (op == "U") list.Remove(sink);
                if (op != "P") return;
                targets = list.ToArray();
            }
            foreach (Action<string, string> t in targets) t(channel, json);
        }

        internal static TcpClient Connect(int port)
        {
            try
            {
                return new TcpClient(IPAddress.Loopback.ToString(), port);
            }
            catch (SocketException)
            {
                // No broker yet: this process starts it (unless another process just did).
                try { Listen(port); } catch (SocketException) { }
                return new TcpClient(IPAddress.Loopback.ToString(), port);
            }
        }

        private static void Listen(int port)
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            new Thread(() =>
            {
                while (true)
                {
                    TcpClient client = listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }) { IsBackground = true }.Start();
        }

        private static void Serve(TcpClient client)
        {
            StreamWriter w = new StreamWriter(client.GetStream()) { AutoFlush = true };
            StreamReader r = new StreamReader(client.GetStream());
            Action<string, string> sink = (ch, json) =>
            {
                try { lock (w) w.WriteLine(ch + "\t" + json); }
                catch (IOException) { }
            };
            try
            {
                string line;
                while ((line = r.ReadLine()) != null)
                {
                    string[] f = line.Split(new[] { '\t' }, 3);
                    Apply(f[0], f[1], f[2], sink);
                }
            }
            catch (IOException) { }
            lock (subscribers) foreach (List<Action<string, string>> list in subscribers.Values) list.Remove(sink);
            client.Close();
        }
    }
}
