/*
 * Checks how RegisterBL writes a registration record into a .sys file and reads it back into the
 * static GblVal.IxdeRoReg. It also checks how dates round-trip through Vars.Encrypt and
 * Vars.Dycrypt. Finally it checks how Secure.dayDifPutPresent_3year turns the HKCU values
 * TotalDays and RegisteredDate into days left. Reading sets GblVal.IxdeRoReg as a side effect, so
 * each test inspects that shared static right after the call. Files go to the per-test temp
 * folder, and registry values go under the per-test Key.
 */
using System;
using System.IO;
using brandui;
using Microsoft.Win32;
using Xunit;

namespace BrameTro.Tests
{
    public class RegistrationTests : TestFolder
    {
        [Fact]
        public void The_registration_record_is_read_back_from_the_sys_file_under_each_of_its_names()
        {
            RegisterBL registry = new RegisterBL();
            // Written under eldirektfilename and read under vvsfilename; the test expects the same
            // record either way, and the dates go in already encoded.
            registry.Serialise1(Path.Combine(Dir, Vars.eldirektfilename + ".sys"), "Gatan 1", "", "progeCAD 2020", "Firma AB", "", "a@firma.se",
                Vars.Encrypt("01-02-2024"), "pw", "070-1234567", "true", "AB-4100-CD", Vars.Encrypt("03-02-2024"), "Anna", Vars.Encrypt("01-02-2024"), "365", "");

            registry.DeSerialise1(Path.Combine(Dir, Vars.vvsfilename + ".sys"));

            IxdeRoRegistration record = GblVal.IxdeRoReg;
            // The plain string fields come back exactly as passed; the three date fields are
            // compared after decoding below.
            Assert.Equal(new[] { "Gatan 1", "progeCAD 2020", "Firma AB", "a@firma.se", "pw", "070-1234567", "true", "AB-4100-CD", "Anna", "365", "" },
                new[] { record.Address, record.CADProgram, record.CompanyName, record.Email, record.Password, record.Phone, record.Registered, record.SerialKey, record.UserName, record.TotalDays, record.Expired });
            Assert.Equal("01-02-2024", Vars.Dycrypt(record.Install));
            Assert.Equal("03-02-2024", Vars.Dycrypt(record.Use));
            Assert.Equal("01-02-2024", Vars.Dycrypt(record.RegisteredDate));
        }

        [Fact]
        public void A_new_record_is_an_unregistered_30_day_trial_from_the_install_date()
        {
            RegisterBL registry = new RegisterBL();
            string install = Vars.Encrypt("05-03-2024");
            // Serialise takes only the install and back dates; the other fields are expected to be
            // filled with trial defaults.
            registry.Serialise(Path.Combine(Dir, Vars.brandfilename + ".sys"), install, Vars.Encrypt("04-03-2024"));

            registry.DeSerialise1(Path.Combine(Dir, Vars.vvsfilename + ".sys"));

            // Use is expected to start equal to Install and stay encoded, while BackDate is
            // decoded to compare.
            Assert.Equal(install, GblVal.IxdeRoReg.Install);
            Assert.Equal(install, GblVal.IxdeRoReg.Use);
            Assert.Equal("04-03-2024", Vars.Dycrypt(GblVal.IxdeRoReg.BackDate));
            // The trial length and the registered flag are held as strings, not as a number or a
            // bool.
            Assert.Equal("30", GblVal.IxdeRoReg.TotalTrialDays);
            Assert.Equal("false", GblVal.IxdeRoReg.Registered);
        }

        [Fact]
        public void No_record_is_read_from_a_missing_or_foreign_file()
        {
            RegisterBL registry = new RegisterBL();
            // Seeded with a non-null record, so the Null assertion shows that the read cleared it
            // rather than leaving it untouched.
            GblVal.IxdeRoReg = new IxdeRoRegistration();
            registry.DeSerialise1(Path.Combine(Dir, "missing.sys"));
            Assert.Null(GblVal.IxdeRoReg);

            // A well-formed XML file without the record also yields null.
            File.WriteAllText(Path.Combine(Dir, "other.sys"), "<configuration />");
            GblVal.IxdeRoReg = new IxdeRoRegistration();
            registry.DeSerialise1(Path.Combine(Dir, "other.sys"));
            Assert.Null(GblVal.IxdeRoReg);
        }

        [Fact]
        public void Stored_dates_are_encoded_and_read_back_the_same_from_either_encoder()
        {
            string stored = Vars.Encrypt("05-03-2024");

            // The encoded form must differ from the input, and both Vars.Encrypt and
            // GblVal.Encrypt must produce text that Dycrypt reverses.
            Assert.NotEqual("05-03-2024", stored);
            Assert.Equal("05-03-2024", Vars.Dycrypt(stored));
            Assert.Equal("05-03-2024", Vars.Dycrypt(GblVal.Encrypt("05-03-2024")));
        }

        [Fact]
        public void Days_left_count_down_from_the_registered_date_and_end_in_expired()
        {
            // globalPath points Secure at the per-test key, so TotalDays and RegisteredDate are
            // read from there.
            Secure secure = new Secure { globalPath = Key };
            RFunct.WriteValue(Registry.CurrentUser, Key, "TotalDays", "30");

            // Dates use dd-MM-yyyy. Registered today with 30 days gives 30 left; 29 days ago gives
            // 30 - 29 = 1; 30 days ago reaches 0 and is reported as expired instead.
            RFunct.WriteValue(Registry.CurrentUser, Key, "RegisteredDate", Vars.Encrypt(DateTime.Today.ToString("dd-MM-yyyy")));
            Assert.Equal("30", secure.dayDifPutPresent_3year());

            RFunct.WriteValue(Registry.CurrentUser, Key, "RegisteredDate", Vars.Encrypt(DateTime.Today.AddDays(-29).ToString("dd-MM-yyyy")));
            Assert.Equal("1", secure.dayDifPutPresent_3year());

            RFunct.WriteValue(Registry.CurrentUser, Key, "RegisteredDate", Vars.Encrypt(DateTime.Today.AddDays(-30).ToString("dd-MM-yyyy")));
            Assert.Equal("expired", secure.dayDifPutPresent_3year());
        }

        [Fact]
        public void Days_left_are_an_error_without_a_readable_period_or_with_a_start_after_today()
        {
            Secure secure = new Secure { globalPath = Key };
            // Nothing is written yet, so the period cannot be read and the result is error.
            Assert.Equal("error", secure.dayDifPutPresent_3year());

            RFunct.WriteValue(Registry.CurrentUser, Key, "TotalDays", "30");
            // A plain date that never went through Encrypt is expected to be treated as
            // unreadable.
            RFunct.WriteValue(Registry.CurrentUser, Key, "RegisteredDate", "05-03-2024");
            Assert.Equal("error", secure.dayDifPutPresent_3year());

            // A start date after today is reported as error rather than as more days than the
            // period.
            RFunct.WriteValue(Registry.CurrentUser, Key, "RegisteredDate", Vars.Encrypt(DateTime.Today.AddDays(1).ToString("dd-MM-yyyy")));
            Assert.Equal("error", secure.dayDifPutPresent_3year());
        }
    }
}
