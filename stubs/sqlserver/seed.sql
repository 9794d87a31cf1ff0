-- Seed of the SQL Server stand-in, run once after src/CreateDatabase.txt on a first start with an
-- empty data folder: the first company's Settings row (mail through the SMTP stand-in, the key the
-- lead API stand-in accepts, nothing of a licence) and three leads dated in the current month (the
-- stand-in gives @MonthStart, @MidMonth and @Today).
USE [MINONIA1]
GO
INSERT INTO [dbo].[Settings] ([CompanyName], [MobileNo], [IMKey], [LicDate], [BackupPath], [FromMail], [FromPWD],
    [SmtpHost], [SmtpPort], [SSL], [MailSubject], [AttchPath], [WAPPBody])
VALUES (N'Contoso Traders', N'9876543210', N'STUBKEY0001', NULL, N'', N'sales@contoso.example', N'secret',
    N'127.0.0.1', N'2525', N'False', N'Your enquiry', N'', NULL)
GO
INSERT INTO [dbo].[LDetails] ([QID], [SrNo], [LeadDate], [BName], [CompName], [Mob], [BCity], [BState], [BCountry],
    [LType], [ProdName], [BEmail], [BAddress], [AltEMail], [AltMob], [BReceiver], [Remark1], [Remark2], [Status])
VALUES
 (N'900000001', 1, @MonthStart, N'Ravi Kumar', N'Kumar Steel Works',
  N'919876500001', N'Pune', N'Maharashtra', N'IN', N'W', N'Stainless Steel Pipes', N'ravi.kumar@kumarsteel.example',
  N'12 MG Road, Pune', N'', N'', N'9876543210', N'', N'', N'New'),
 (N'900000002', 2, @MidMonth,
  N'Anita Sharma', N'Sharma Exports', N'919876500002', N'Jaipur', N'Rajasthan', N'IN', N'B', N'Brass Fittings',
  N'anita@sharmaexports.example', N'4 Civil Lines, Jaipur', N'', N'', N'9876543210', N'', N'', N'New'),
 (N'900000003', 3, @Today, N'John Miller', N'Miller Supplies', N'9876500003', N'Chennai',
  N'Tamil Nadu', N'IN', N'W', N'Copper Wire', N'john.miller@millersupplies.example', N'9 Anna Salai, Chennai',
  N'', N'', N'9876543210', N'', N'', N'New')
GO
