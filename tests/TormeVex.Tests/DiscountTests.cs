/*
 * Round-trips the discount records through their XML and binary forms and checks the rules the
 * types keep along the way. Dates lose fractions of a second, selection is not saved, and a
 * changed leading byte stops a binary load. Preset dates widen to whole days, and XML loading
 * appends to a list. Also checks the name comparer used to sort discount lists, and that a
 * discount info list keeps its source, token, promotion and buckets in both forms.
 */
using System;
using System.Collections;
using Xunit;

namespace TormeVex.Tests
{
    public class DiscountTests
    {
        /// <summary>
        /// Fixed IDs let the loaded values be checked against known Guids.
        /// </summary>
        private static readonly Guid Id1 = new Guid("11111111-1111-1111-1111-111111111111");
        private static readonly Guid Id2 = new Guid("22222222-2222-2222-2222-222222222222");

        [Fact]
        public void DiscountEffectiveDate_XmlRoundTripKeepsWholeSecondsOnly()
        {
            // The start time carries 250 milliseconds, which the XML form drops: 14:30:05.250
            // reads back as 14:30:05.
            var date = new DiscountEffectiveDate(Id1, 12.5f, Id2, new DateTime(2024, 3, 1, 14, 30, 5, 250), new DateTime(2024, 6, 30), new DateTime(2024, 1, 2, 3, 4, 5));
            date.IsSelected = true;

            var loaded = new DiscountEffectiveDate();
            loaded.LoadSerialization(date.GetSerialization());

            Assert.Equal(Id1, loaded.DiscountID);
            Assert.Equal(12.5f, loaded.Percent);
            Assert.Equal(Id2, loaded.PresetDiscountID);
            Assert.Equal(new DateTime(2024, 3, 1, 14, 30, 5), loaded.StartDate);
            Assert.Equal(new DateTime(2024, 6, 30), loaded.EndDate);
            Assert.Equal(new DateTime(2024, 1, 2, 3, 4, 5), loaded.LastUpdated);
            // IsSelected was set to true before saving but comes back false, so selection is not
            // part of the saved form.
            Assert.False(loaded.IsSelected);
        }

        [Fact]
        public void ClientDiscountEffectiveDate_XmlRoundTripKeepsThePresetDiscount()
        {
            var date = new ClientDiscountEffectiveDate(Id1, Id2, 12.5f, Id2, new DateTime(2024, 3, 1), new DateTime(2024, 6, 30, 23, 59, 0), new DateTime(2024, 1, 2));

            var loaded = new ClientDiscountEffectiveDate();
            loaded.LoadSerialization(date.GetSerialization());

            Assert.Equal(Id2, loaded.PresetDiscountID);
        }

        [Fact]
        public void DiscountEffectiveDateList_BinaryRoundTripAndVersionCheck()
        {
            // The entries hold DateTime.MaxValue, DateTime.MinValue and an empty preset Guid, so
            // the binary form must carry these extreme values unchanged.
            var list = new DiscountEffectiveDateList
            {
                new DiscountEffectiveDate(Id1, 5f, Guid.Empty, new DateTime(2024, 1, 1), DateTime.MaxValue, new DateTime(2024, 2, 2)),
                new DiscountEffectiveDate(Id2, 7.25f, Id1, DateTime.MinValue, new DateTime(2025, 1, 1, 8, 0, 0), new DateTime(2024, 2, 3))
            };
            byte[] data = list.GetBinarySerialization();

            var loaded = new DiscountEffectiveDateList();
            loaded.LoadBinarySerialization(data);

            Assert.Equal(2, loaded.Count);
            Assert.Equal(Id2, loaded[1].DiscountID);
            Assert.Equal(7.25f, loaded[1].Percent);
            Assert.Equal(Id1, loaded[1].PresetDiscountID);
            Assert.Equal(new DateTime(2025, 1, 1, 8, 0, 0), loaded[1].EndDate);
            Assert.Equal(DateTime.MaxValue, loaded[0].EndDate);

            // Changing the leading byte to 2 makes the load throw a plain Exception instead of
            // reading the rest.
            data[0] = 2;
            Assert.Throws<Exception>(() => new DiscountEffectiveDateList().LoadBinarySerialization(data));
        }

        [Fact]
        public void PresetDiscountEffectiveDate_SettersWidenDatesToWholeDays()
        {
            // The constructor keeps the times as given; only the StartDate and EndDate setters
            // widen them.
            var preset = new PresetDiscountEffectiveDate(Id1, 3f, new DateTime(2024, 5, 6, 14, 30, 0), new DateTime(2024, 5, 9, 8, 15, 0), DateTime.Now);
            Assert.Equal(new DateTime(2024, 5, 6, 14, 30, 0), preset.StartDate);

            // Through the setters, 14:30 on the 6th drops to midnight of that day, and 08:15 on
            // the 9th moves to 23:59:59 of that day.
            preset.StartDate = new DateTime(2024, 5, 6, 14, 30, 0);
            preset.EndDate = new DateTime(2024, 5, 9, 8, 15, 0);
            Assert.Equal(new DateTime(2024, 5, 6), preset.StartDate);
            Assert.Equal(new DateTime(2024, 5, 9, 23, 59, 59), preset.EndDate);

            // MinValue and MaxValue pass through the setters unchanged, so open-ended ranges stay
            // open.
            preset.StartDate = DateTime.MinValue;
            preset.EndDate = DateTime.MaxValue;
            Assert.Equal(DateTime.MinValue, preset.StartDate);
            Assert.Equal(DateTime.MaxValue, preset.EndDate);
        }

        [Fact]
        public void PresetDiscountEffectiveDateList_XmlLoadAppendsAndNormalizes()
        {
            var list = new PresetDiscountEffectiveDateList
            {
                new PresetDiscountEffectiveDate(Id1, 4f, new DateTime(2024, 1, 1, 9, 0, 0), new DateTime(2024, 1, 31, 9, 0, 0), new DateTime(2024, 1, 1))
            };
            string xml = list.GetSerialization();

            var loaded = new PresetDiscountEffectiveDateList();
            loaded.LoadSerialization(xml);
            // Loading the same XML twice gives two entries, so LoadSerialization appends to the
            // list rather than replacing its contents.
            loaded.LoadSerialization(xml);

            Assert.Equal(2, loaded.Count);
            Assert.Equal(Id1, loaded[1].PresetDiscountID);
            Assert.Equal(4f, loaded[1].Percent);
            // The loaded entry is widened to whole days: 09:00 on the 1st becomes midnight, and
            // 09:00 on the 31st becomes 23:59:59.
            Assert.Equal(new DateTime(2024, 1, 1), loaded[1].StartDate);
            Assert.Equal(new DateTime(2024, 1, 31, 23, 59, 59), loaded[1].EndDate);
        }

        [Fact]
        public void DiscountInfoComparer_SortsByNameEitherWayAndRejectsOtherTypes()
        {
            var list = new ArrayList
            {
                new DiscountInfo("Volume", 2f, Id1, DiscountInfo.DiscountSourceEnum.Client, new DiscountBucketList()),
                new DiscountInfo("Annual", 1f, Id2, DiscountInfo.DiscountSourceEnum.Quote, new DiscountBucketList()),
                new DiscountInfo("Promo", 3f, Guid.Empty, DiscountInfo.DiscountSourceEnum.Promotion, new DiscountBucketList())
            };
            var comparer = new DiscountInfoComparer();

            // The comparer orders by Name, ascending unless SortDescending is set.
            list.Sort(comparer);
            Assert.Equal(new[] { "Annual", "Promo", "Volume" }, new[] { ((DiscountInfo)list[0]).Name, ((DiscountInfo)list[1]).Name, ((DiscountInfo)list[2]).Name });

            comparer.SortDescending = true;
            list.Sort(comparer);
            Assert.Equal("Volume", ((DiscountInfo)list[0]).Name);

            // Comparing a DiscountInfo with anything else, here a string, throws
            // ArgumentException.
            Assert.Throws<ArgumentException>(() => comparer.Compare(list[0], "Annual"));
        }

        [Fact]
        public void DiscountInfoList_XmlAndBinaryKeepSourceTokenAndBuckets()
        {
            var buckets = new DiscountBucketList
            {
                new DiscountBucket { DiscountBucketID = 9, Name = "Tier 1", DiscountID = Id1, TreeID = 4, DiscountPercent = 2.5f, LowThreshold = 100, HighThreshold = 500, Priority = 1, StartDate = new DateTime(2024, 1, 1), EndDate = new DateTime(2024, 12, 31) }
            };
            // The bucket has every field set, and the info uses the optional token and promotion
            // ID arguments, so both forms must carry all of them.
            var list = new DiscountInfoList
            {
                new DiscountInfo("Spring", 10f, Id1, DiscountInfo.DiscountSourceEnum.ClientShipAddress, buckets, "T-1", 42)
            };

            var fromXml = new DiscountInfoList();
            fromXml.LoadSerialization(list.GetSerialization());
            var fromBinary = new DiscountInfoList();
            fromBinary.LoadBinarySerialization(list.GetBinarySerialization());

            foreach (DiscountInfoList loaded in new[] { fromXml, fromBinary })
            {
                DiscountInfo info = loaded[0];
                Assert.Equal("Spring", info.Name);
                Assert.Equal(10f, info.Value);
                Assert.Equal(Id1, info.ID);
                Assert.Equal(DiscountInfo.DiscountSourceEnum.ClientShipAddress, info.Source);
                Assert.Equal("T-1", info.Token);
                Assert.Equal(42, info.PromotionID);
                Assert.Single(info.Buckets);
                Assert.Equal(500f, info.Buckets[0].HighThreshold);
                Assert.Equal(new DateTime(2024, 12, 31), info.Buckets[0].EndDate);
                Assert.Equal(fromXml[0].Buckets.Count, loaded.Buckets.Count);
            }
            // The list can also be indexed by name, which returns the same object as the
            // positional index.
            Assert.Same(fromXml[0], fromXml["Spring"]);
        }
    }
}
