/*
 * Puts the message-of-the-day Message control in a form and checks what Initialize shows. It fills
 * the title label, the posted-date label and the body, reading the contents as plain text or RTF
 * according to the message's format. Motd builds messages with a fixed title and dates, so only
 * the format and contents vary.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.MessageOfTheDay;
using Xunit;

namespace ZALDETIA.Controls.MessageOfTheDayControl.Tests
{
    public class MessageTests
    {
        private static clsMessageOfTheDay Motd(MessageFormat format, string contents)
        {
            // The second date is the one lblDatePosted shows, rendered with the default
            // DateTime.ToString of the current culture.
            return new clsMessageOfTheDay(Guid.NewGuid(), 1, "Price update", contents,
                new DateTime(2020, 1, 1), new DateTime(2020, 2, 3, 4, 5, 6), format,
                new List<int>(), false, new Dictionary<Guid, Dictionary<Guid, string>>());
        }

        [Fact]
        public void InitializeShowsTitleDateAndBodyByFormat()
        {
            using (var form = new Form())
            using (var message = new Message())
            {
                form.Controls.Add(message);
                var body = (RichTextBox)message.Controls.Find("rtxtMessage", true)[0];

                // The braces stay literal in Plain format, which shows the contents are not parsed
                // as RTF.
                message.Initialize(Motd(MessageFormat.Plain, "New prices start {Monday}."));
                Assert.Equal("Price update", message.Controls.Find("lblMsgTitle", true)[0].Text);
                Assert.Equal(new DateTime(2020, 2, 3, 4, 5, 6).ToString(), message.Controls.Find("lblDatePosted", true)[0].Text);
                Assert.Equal("New prices start {Monday}.", body.Text);

                // In RTF, \b is a formatting control word and does not appear as text, so the body
                // reads "Bold news". Trim allows for whitespace the rich text box keeps around it.
                message.Initialize(Motd(MessageFormat.RTF, @"{\rtf1\ansi Bold \b news}"));
                Assert.Equal("Bold news", body.Text.Trim());
            }
        }
    }
}
