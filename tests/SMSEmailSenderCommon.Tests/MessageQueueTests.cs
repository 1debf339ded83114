using System;
using System.Collections.Concurrent;
using System.Threading;
using SMSEmailSenderCommon;
using Xunit;

namespace SMSEmailSenderCommon.Tests
{
    public class MessageQueueTests
    {
        // The SMS and e-mail clients of the sender service hand in an ICommunicationClient; this one records what it is given.
        private class RecordingClient : ICommunicationClient
        {
            private readonly Func<string, bool> _answer;
            public readonly ConcurrentQueue<string> Received = new ConcurrentQueue<string>();
            public RecordingClient(Func<string, bool> answer) { _answer = answer; }
            public bool Send(string header, string content)
            {
                Received.Enqueue(header + "|" + content);
                return _answer(header);
            }
        }

        private static MessageQueue NewQueue(ICommunicationClient client, BlockingCollection<string> sent, BlockingCollection<string> failed)
        {
            var queue = new MessageQueue(client);
            queue.Sent += (key, content) => sent.Add(key + "|" + content);
            queue.Failed += (key, content) => failed.Add(key + "|" + content);
            return queue;
        }

        [Fact]
        public void AddedMessageIsSentOnceAndLeavesTheQueue()
        {
            var client = new RecordingClient(header => true);
            var sent = new BlockingCollection<string>();
            var failed = new BlockingCollection<string>();
            var queue = NewQueue(client, sent, failed);

            queue.Add("+972500000001", "alarm in house 3");
            queue.Add("+972500000001", "a repeat of the same key is ignored");

            Assert.True(sent.TryTake(out var message, TimeSpan.FromSeconds(10)));
            Assert.Equal("+972500000001|alarm in house 3", message);
            Assert.Equal(string.Empty, queue.Get("+972500000001"));
            Thread.Sleep(1500);
            Assert.Single(client.Received);
            Assert.Empty(failed);
        }

        [Fact]
        public void RefusedMessageRaisesFailedAndThrowingClientIsDropped()
        {
            var sent = new BlockingCollection<string>();
            var failed = new BlockingCollection<string>();
            var queue = NewQueue(new RecordingClient(header => false), sent, failed);

            queue.Add("to@mail.example", "refused");
            Assert.True(failed.TryTake(out var message, TimeSpan.FromSeconds(10)));
            Assert.Equal("to@mail.example|refused", message);

            queue.ChangeClient(new RecordingClient(header => { throw new InvalidOperationException("no modem"); }));
            queue.Add("+972500000002", "modem gone");
            Assert.True(failed.TryTake(out message, TimeSpan.FromSeconds(10)));
            Assert.Null(queue._client);

            queue.Add("+972500000003", "no client");
            Assert.True(failed.TryTake(out message, TimeSpan.FromSeconds(10)));
            Assert.Equal("+972500000003|no client", message);
            Assert.Empty(sent);
        }
    }
}
