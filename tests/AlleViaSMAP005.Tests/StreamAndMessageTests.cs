/*
 * Checks two things from part 005: CS.GetNameFromFullName drops a trailing index from a name, and
 * MsgExchange passes a message from one registered control to the others and hands back their
 * replies. Board stands in for a control. Send raises evMessageSent with an empty Hashtable for
 * the replies. MsgProc records the data it receives and answers with its preset Reply.
 */
using System.Collections;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Streams;
using Xunit;

// Part 005 without the CAD program: CS names and the message exchange between controls.
public class StreamAndMessageTests
{
    /// <summary>
    /// An index written as "_12" or as "(3)" is removed, so "CS_12" gives "CS" and "Hole(3)" gives
    /// "Hole"; a name with no index, like "Top", comes back unchanged.
    /// </summary>
    [Theory]
    [InlineData("CS_12", "CS")]
    [InlineData("Hole(3)", "Hole")]
    [InlineData("Top", "Top")]
    public void CSNameDropsTrailingIndex(string fullName, string name)
    {
        Assert.Equal(name, CS.GetNameFromFullName(fullName));
    }

    private class Board : IMessageExchange
    {
        public event evMessageSentEventHandler evMessageSent;
        public object Received;
        public object Reply;

        public Hashtable Send(object data)
        {
            var replies = new Hashtable();
            // The event is raised without a null check, so Send is only called on a board that is
            // registered with the exchange.
            evMessageSent(this, data, null, MsgExchange.MSG_TYPE.Change, 0, replies);
            return replies;
        }

        public object MsgProc(object Sender, object Data, object Data2, MsgExchange.MSG_TYPE MessageType, int UserType)
        {
            Received = Data;
            return Reply;
        }
    }

    [Fact]
    public void MessageReachesTheOtherControlAndItsReplyComesBack()
    {
        var ex = new MsgExchange();
        var a = new Board();
        var b = new Board { Reply = "ok" };
        Assert.True(ex.RegisterControl(a));
        Assert.True(ex.RegisterControl(b));
        // Registering a control that is already registered returns false.
        Assert.False(ex.RegisterControl(b));

        Hashtable replies = a.Send("part changed");
        Assert.Equal("part changed", b.Received);
        // The sender does not receive its own message.
        Assert.Null(a.Received);
        Assert.Equal("ok", replies[a]);

        Assert.True(ex.UnregisterControl(b));
        // Cleared so that the next assertion shows the second message no longer reaches the
        // unregistered board.
        b.Received = null;
        a.Send("again");
        Assert.Null(b.Received);
    }
}
