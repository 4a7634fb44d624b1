/*
 * When an event fires on a sample, this action decides from the sample's "Stages" and
 * "ContainerType" attributes and its location whether to write a passport number. If so, it puts
 * the number into the "QualityCertificate" field of the "ICQDataSheet" info card. The number is
 * built in getPasportNumberValue: getLocation finds the location, updateNumber advances a
 * per-location counter inside a database transaction, and getFormedNumber and getDate format the
 * parts. Exceptions in Execute are logged and not rethrown.
 */
using System;
using System.Linq;
using RnD.Attributes;
using RnD.Common.CustomFunctions;
using RnD.Model;
using RnD.API;
using RnD.Model.EF;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;

namespace Actions
{
    using RnD.Common.Enums;

    [CustomFunction("fenverexUpdatePasportNumber2", RnD.Common.Enums.CustomFunctionType.UniversalCustomAction)]
    public class FenverexUpdatePasportNumber2 : AdvancedCustomFunction, ICustomAction<ICustomContext>
    {
        public FenverexUpdatePasportNumber2(IAPI aAPI) : base(aAPI)
        {
        }
        
        public void Execute(ICustomContext aContext)
        {
            try
            {
                Log.DebugFormat("fenverex Executing action for event type {0} ...", aContext.Event.EventType);

                var entityType = aContext.Entity.GetType();

                // Entities that are not samples are only logged with a warning.
                if (IsLike<ISample>(entityType))
                {
                    // The attributes and info cards read below come from this object fetched by
                    // ID, not from the context entity itself.
                    var lSample = API.Sample.GetSample(((ISample) aContext.Entity).ID);

                    // This is the LO of the first RndvScLo row for the sample, and it selects
                    // which container rule applies below.
                    var loId = (int) DatabaseContext.RndvScLo.Where(i => i.SC == lSample.ID).Select(l => l.LO).FirstOrDefault();
                        
                    var needUpdatePassportNumber = false;

                    Log.InfoFormat("fenverex Executing for request {0}, in status {1}", lSample.ID,
                        lSample.Status);

                    // Only the first matching attribute counts, and a missing attribute leaves the
                    // flag unchanged.
                    var stages = lSample.Attributes.Where(a => a.ShortDescription == "Stages").FirstOrDefault();
                    if (stages != null)
                    {
                        if (stages.Value == "Blending" || stages.Value == "Tank AC" || stages.Value == "ПК резервуара")
                        {
                            needUpdatePassportNumber = true;
                        }
                    }
                    
                    var containerType = lSample.Attributes.Where(a => a.ShortDescription == "ContainerType").FirstOrDefault();
                    if (containerType != null)
                    {
                        // At location 6 only the listed container values set the flag. At any
                        // other location, the mere presence of the attribute sets it, whatever its
                        // value.
                        if (loId == 6)
                        {
                            if (containerType.Value == "Filling A / C" || containerType.Value == "Filling W / C"  || containerType.Value == "А / Ц"  || containerType.Value == "В / Ц"  || containerType.Value == "A / C"  || containerType.Value == "W / C" || containerType.Value == "Filling")
                            {
                                needUpdatePassportNumber = true;
                            }
                        }
                        else
                        {
                            needUpdatePassportNumber = true;
                        }
                    }

                    if (needUpdatePassportNumber)
                    {
                        // A missing card or field only logs a warning, and getPasportNumberValue
                        // is then not called, so no counter value is used up.
                        var lInfoCard = lSample.InfoCards.Where(i => i.ShortDescription == "ICQDataSheet").FirstOrDefault();
                        if (lInfoCard != null)
                        {
                            var lInfoField = lInfoCard.InfoFields.Where(i => i.ShortDescription == "QualityCertificate").FirstOrDefault();
                            if (lInfoField != null)
                            {
                                lInfoField.InfoFieldValue = getPasportNumberValue(lSample);
                            }
                            else
                            {
                                Log.WarnFormat("fenverex lInfoField not found");
                            }
                        }
                        else
                        {
                            Log.WarnFormat("fenverex lInfoCard not found");
                        }
                    }
                }
                else
                {
                    Log.WarnFormat("Cannot handle the following domain object type: '{0}'.", entityType.FullName);
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
        }

        /// <summary>
        /// The table name is "PasportNumber" with the location ID appended; location 3, for
        /// example, uses [RndSuite].[PasportNumber3]. Only the row whose Name is 'def' is read and
        /// updated.
        /// </summary>
        public string updateNumber(int locationId)
        {
            var number = 777;
            using (var transaction = DatabaseContext.Database.BeginTransaction())
            {
                // The counter starts over when it has reached 9999 or when its stored year is
                // older than the current year. A stored 9999 becomes 1, a stored 41 from an
                // earlier year becomes 1, and a stored 41 from this year becomes 42.
                var command = string.Format("DECLARE @current int\r\nDECLARE @currentYear int\r\nDECLARE @passportLastYear int\r\nset @currentYear = CAST(Year(GETDATE()) AS int)\r\nselect @current = [PasportNumber] FROM[RndSuite].[PasportNumber{0}] WHERE[Name] = 'def'\r\nif @current >= 9999 set @current = 0\r\nselect @passportLastYear = cYear from [RndSuite].[PasportNumber{1}] Where[Name] = 'def'\r\nif @passportLastYear < @currentYear set @current = 0\r\nupdate [RndSuite].[PasportNumber{2}] set[PasportNumber] = @current + 1, [cYear] = @currentYear Where[Name] = 'def'", locationId, locationId, locationId);
                // This empty select takes an exclusive table lock that lasts until commit.
                // Concurrent callers for the same location therefore wait instead of reading the
                // same counter, so it must run before the update.
                DatabaseContext.Database.ExecuteSqlCommand(string.Format("SELECT TOP 0 NULL FROM [RndSuite].[PasportNumber{0}] WITH (TABLOCKX)", locationId));
                DatabaseContext.Database.ExecuteSqlCommand(command);

                // The read happens inside the same transaction, so it sees the value just written;
                // if there is no 'def' row it gives 0.
                number = DatabaseContext.Database.SqlQuery<int>(string.Format("SELECT [PasportNumber] FROM [RndSuite].[PasportNumber{0}] WHERE [Name] = 'def'", locationId)).FirstOrDefault();

                transaction.Commit();
            }
            return number.ToString();
        }

        /// <summary>
        /// The number is padded to four digits by prefixing three zeros and keeping the last four
        /// characters: "7" becomes "0007" and "1234" stays "1234". Longer input loses its leading
        /// digits, so "12345" becomes "2345".
        /// </summary>
        public string getFormedNumber(string newNumber)
        {
            newNumber = "000" + newNumber;
            return newNumber.Substring(newNumber.Length - 4);

        }

        public void getLocation(ISample lSample, ref int locationId, ref string locationName)
        {
            var loId = (int) DatabaseContext.RndvScLo.Where(i => i.SC == lSample.ID).Select(l => l.LO).FirstOrDefault();
            locationId = loId;

            // If no location row matches, location is null and the next line throws.
            var location = DatabaseContext.RndvLo.Where(l => l.LO == loId).FirstOrDefault();

            locationName = location.SHORT_DESC;
        }

        public string getDate()
        {
            var now = DateTime.Now;
            // This gives a two-digit month followed by a two-digit year, taken from the local
            // clock.
            return now.ToString("MMyy");

        }

        /// <summary>
        /// Each call advances the counter. A counter value of 42 at location 6 yields "0042-6-"
        /// followed by getDate's four digits.
        /// </summary>
        public string getPasportNumberValue(ISample sample)
        {
            int locationId = 0;
            string locationName="";
            getLocation(sample, ref locationId, ref locationName);
            string newNumber = updateNumber(locationId);

            string formedNumber = getFormedNumber(newNumber);
            string createdDate = getDate();
            return formedNumber + "-" + locationId + "-" + createdDate;
        }
    }
}
