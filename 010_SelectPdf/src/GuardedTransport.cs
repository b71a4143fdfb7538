/*
 * Wraps a RawTransport, forwarding size queries and Flush unchanged. Receive and Send check their
 * arguments and then call through. When a call fails, the transport is aborted with an alert code
 * before the error is passed on, so a failure always shuts the connection before the caller sees
 * it. The one exception is a socket error that BinaryIO.ysh accepts, which is rethrown without an
 * abort.
 */
using System;
using System.IO;
using System.Net.Sockets;

sealed class GuardedTransport
    : IDigestStream, IReleasable
{
    /// <summary>
    /// All real I/O goes to this object. The wrapper adds only checks and failure handling.
    /// </summary>
    private readonly RawTransport transport;

    internal GuardedTransport(RawTransport transport)
    {
        this.transport = transport;
    }

    public int AvailableBytes()
    {
        return transport.AvailableBytes();
    }

    public int MaxPacketSize()
    {
        return transport.MaxPacketSize();
    }

    public int Receive(byte[] buffer, int offset, int length, int waitMillis)
    {
        int received = default;

        if (buffer == null)
        {
            throw new ArgumentNullException("'buffer' cannot be null");
        }
        // The offset must point inside the buffer even when length is 0, so an empty buffer is
        // always rejected.
        if (offset < 0 || offset >= buffer.Length)
        {
            throw new ArgumentException("'offset' must specify a valid position in 'buffer'" + offset, "offset");
        }
        if (length < 0 || length > (buffer.Length - offset))
        {
            throw new ArgumentException("'len' must be non-negative and no greater than 'buffer.length - offset'" + length, "len");
        }
        // A wait of zero is allowed; only negative values are refused.
        if (waitMillis < 0)
        {
            throw new ArgumentException("cannot be negative", "waitMillis");
        }

        try
        {
            int count = transport.Receive(buffer, offset, length, waitMillis);

            received = count;
        }
        catch (AlertException alert)
        {
            // An alert keeps its own code when the transport is aborted, and the same alert object
            // is rethrown.
            transport.Abort(alert.acgc());
            throw alert;
        }
        catch (IOException ioException)
        {
            // I/O errors abort with code 80 but reach the caller as the original IOException.
            transport.Abort((byte)80);
            throw ioException;
        }
        catch (SocketException socketException)
        {
            // BinaryIO.ysh decides which socket errors leave the transport open. The others abort
            // with 80 and are wrapped in an AlertException that keeps the socket error as its
            // cause.
            if (!BinaryIO.ysh(socketException))
            {
                transport.Abort((byte)80);
                throw new AlertException((byte)80, socketException);
            }

            throw socketException;
        }
        catch (Exception exception)
        {
            // Any other failure is turned into alert 80 after the abort, so callers see only these
            // exception kinds.
            transport.Abort((byte)80);
            throw new AlertException((byte)80, exception);
        }

        return received;
    }

    /// <summary>
    /// Uses the same checks and failure handling as Receive, with no wait argument.
    /// </summary>
    public void Send(byte[] buffer, int offset, int length)
    {
        if (buffer == null)
        {
            throw new ArgumentNullException("'buffer' cannot be null");
        }
        if (offset < 0 || offset >= buffer.Length)
        {
            throw new ArgumentException("'offset' must specify a valid position in 'buffer'" + offset, "offset");
        }
        if (length < 0 || length > (buffer.Length - offset))
        {
            throw new ArgumentException("'len' must be non-negative and no greater than 'buffer.length - offset'" + length, "len");
        }

        try
        {
            transport.Send(buffer, offset, length);
        }
        catch (AlertException alert)
        {
            transport.Abort(alert.acgc());
            throw alert;
        }
        catch (IOException ioException)
        {
            transport.Abort((byte)80);
            throw ioException;
        }
        catch (SocketException socketException)
        {
            if (!BinaryIO.ysh(socketException))
            {
                transport.Abort((byte)80);
                throw new AlertException((byte)80, socketException);
            }

            throw socketException;
        }
        catch (Exception exception)
        {
            transport.Abort((byte)80);
            throw new AlertException((byte)80, exception);
        }
    }

    /// <summary>
    /// Flush is passed straight through, without argument checks or abort on failure.
    /// </summary>
    public void Flush()
    {
        transport.Flush();
    }
}
