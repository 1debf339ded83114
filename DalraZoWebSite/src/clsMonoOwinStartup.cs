using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Owin;

namespace DalraZo.WebSite
{
    /// <summary>
    /// The OWIN start-up named in Web.config (owin:appStartup) for Mono, which hosts the site here: Mono's ASP.NET has no
    /// asynchronous flush (HttpResponseBase.BeginFlush), which SignalR's transports call through Microsoft.Owin.Host.SystemWeb,
    /// so each response body is flushed synchronously; then the site's own <see cref="SignalRStartup"/> runs.
    /// </summary>
    public class clsMonoOwinStartup
    {
        public void Configuration(IAppBuilder app)
        {
            app.Use(new Func<Func<IDictionary<string, object>, Task>, Func<IDictionary<string, object>, Task>>(next => environment =>
            {
                environment["owin.ResponseBody"] = new clsSyncFlushStream((Stream)environment["owin.ResponseBody"]);
                return next(environment);
            }));
            new SignalRStartup().Configuration(app);
        }
    }

    /// <summary>A response body that writes and flushes synchronously (see <see cref="clsMonoOwinStartup"/>).</summary>
    public class clsSyncFlushStream : Stream
    {
        private readonly Stream m_InnerStream;

        public clsSyncFlushStream(Stream prmInnerStream)
        {
            m_InnerStream = prmInnerStream;
        }

        public override bool CanRead { get { return false; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return true; } }
        public override long Length { get { throw new NotSupportedException(); } }
        public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }

        public override void Flush() { m_InnerStream.Flush(); }

        public override Task FlushAsync(CancellationToken cancellationToken)
        {
            m_InnerStream.Flush();
            return Task.FromResult(0);
        }

        public override void Write(byte[] buffer, int offset, int count) { m_InnerStream.Write(buffer, offset, count); }

        public override Task WriteAsync(byte[] buffer, int offset, int count, CancellationToken cancellationToken)
        {
            m_InnerStream.Write(buffer, offset, count);
            return Task.FromResult(0);
        }

        public override int Read(byte[] buffer, int offset, int count) { throw new NotSupportedException(); }
        public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
        public override void SetLength(long value) { throw new NotSupportedException(); }
    }
}
