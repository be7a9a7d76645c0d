/*
 * Round-trips a message-of-the-day list through its binary form. It checks that the ID, title,
 * brand numbers, acknowledge flag and the nested map of application to screen to text all survive.
 */
using System;
using System.Collections.Generic;
using TormeVex.MessageOfTheDay;
using Xunit;

namespace TormeVex.Tests
{
    public class MessageOfTheDayTests
    {
        [Fact]
        public void MessageList_BinaryRoundTripKeepsBrandsAndApplications()
        {
            Guid app = Guid.NewGuid();
            Guid screen = Guid.NewGuid();
            // Two levels of Guid keys: an application ID maps to screen IDs, and each screen ID
            // has its own text.
            var applications = new Dictionary<Guid, Dictionary<Guid, string>> { { app, new Dictionary<Guid, string> { { screen, "Quote" } } } };
            var list = new clsMessageOfTheDayList
            {
                new clsMessageOfTheDay(Guid.NewGuid(), 2, "Closed Friday", "The plant is closed.", new DateTime(2024, 1, 2), new DateTime(2024, 1, 3),
                    MessageFormat.Text, new List<int> { 4, 9 }, true, applications)
            };

            var loaded = new clsMessageOfTheDayList();
            loaded.LoadBinarySerialization(list.GetBinarySerialization());

            clsMessageOfTheDay message = loaded[0];
            Assert.Equal(list[0].ID, message.ID);
            Assert.Equal("Closed Friday", message.Title);
            Assert.Equal(new[] { 4, 9 }, message.Brands);
            Assert.True(message.Acknowledgeable);
            Assert.Equal("Quote", message.MessagesToApplications[app][screen]);
        }
    }
}
