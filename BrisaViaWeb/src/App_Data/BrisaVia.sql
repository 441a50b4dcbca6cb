-- BrisaVia database for Microsoft SQL Server (T-SQL), table prefix BV_.
-- Batches are separated by lines holding just GO; every batch starts with its statement.
-- Create the database with a Chinese, case-insensitive collation (for example
-- Chinese_PRC_CI_AS): the code writes every text literal as '...' (never N'...') and spells
-- table and column names in several cases.
--
-- Contents: 35 tables; the paging procedure BV_CommonPage; the seed rows (settings, default
-- template, super administrator, reserved member 1). Flags are int (the code compares them
-- with = 1); prices and bonuses are int.
--
-- BV_CommonPage: @Fieldstr column list (or *), @tblName FROM text (a table or joins),
-- @Where condition without WHERE (may be empty), @Orderby the full clause including ORDER BY,
-- @pageSize, @page (1-based), @Counts the row count the caller already knows. It returns one
-- result set: the rows of the requested page with the @Fieldstr columns, plus [__rn].
--
-- BV_Sysset holds one row; these settings are "§"-separated arrays:
--   S_WebSet (30 fields, 0..29): 0 name, 1 title, 2 description, 3 keywords, 4 local name,
--     5 free text, 6 logo, 7 url, 8 ICP, 9 site switch (1 open, 0 closed), 10 closed notice,
--     11, 12 radio lists (0), 13 seconds between news reviews (0 = no limit), 14 bonus unit,
--     15 bonus name, 16 minimum withdrawal, 17 withdrawals in hundreds only (1/0),
--     18 banks (comma list), 19 registration bonus, 20 profile bonus, 21 always 0,
--     22, 23 empty, 24 Mapbar key, 25 map point, 26 empty, 27/28 news picture width/height,
--     29 news thumbnail percentages ("|" list).
--   S_RegSet: registration switch (1 open) § 0 § captcha (1 required).
--   S_WebContact: email § telephone § QQ § address.
--   S_HotelReviews / S_SceneryReviews / S_LineReviews (11 fields): 0 most pictures per review,
--     1/2 smallest upload width/height (0 = any), 3 bonus per approved picture,
--     4/5 picture width/height (review crop size and base of the thumbnails),
--     6 thumbnail percentages ("|" list), 7/8 shortest/longest review text,
--     9 good-rating threshold, 10 medium-rating threshold (sum of four 1..5 ratings).
--   S_UpSet (8 fields): 0/1 smallest picture width/height that gets the watermark,
--     2 watermark image path under the site root (Sys/Images/watermark.png, must exist),
--     3 position (0 top right, 1 top left, 2 bottom left, 3 bottom right, other centre),
--     4/5 x/y margin, 6 JPEG quality, 7 crop uploads to the configured size (1/0).
--
-- Seeded rows (inserted in order, so identities come out as 1):
--   BV_Template 1: 默认模板, folder default (Sys/Resource/Template/default/), T_Default = 1.
--   BV_Admin 1: super administrator admin / admin888; A_UserPass is the lower-case hex MD5
--     of the UTF-8 bytes of the password. A_Permissions is empty: Admin.NotPermissions
--     returns False (allowed) whenever the stored permissions are empty, so every page passes,
--     permission 0 (administrators) included, which the admin form never grants to others.
--   BV_User 1: the reserved member (anonymous reviews and questions, messages to every member,
--     pictures without an owner). U_Mark = 0 and a password that is no MD5 keep anyone from
--     logging in as it.

CREATE TABLE [BV_Admin] (
    A_ID int IDENTITY(1,1) PRIMARY KEY,
    A_UserName nvarchar(50) NOT NULL,
    A_UserPass nvarchar(50) NOT NULL,
    A_Permissions nvarchar(500) NOT NULL DEFAULT (''),
    A_LoginIP nvarchar(50) NOT NULL DEFAULT (''),
    A_LoginDate datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_About] (
    A_ID int IDENTITY(1,1) PRIMARY KEY,
    A_Pid int NOT NULL DEFAULT (0),
    A_Title nvarchar(200) NOT NULL DEFAULT (''),
    A_Url nvarchar(255) NOT NULL DEFAULT (''),
    A_Text nvarchar(max) NOT NULL DEFAULT (''),
    A_OrderId int NOT NULL DEFAULT (0),
    A_RanNum nvarchar(50) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_AD] (
    A_ID int IDENTITY(1,1) PRIMARY KEY,
    A_Type int NOT NULL DEFAULT (0),
    A_OrderId int NOT NULL DEFAULT (0),
    A_Text nvarchar(max) NOT NULL DEFAULT (''),
    A_Url nvarchar(255) NOT NULL DEFAULT (''),
    A_RanNum nvarchar(50) NOT NULL DEFAULT (''),
    A_Description nvarchar(500) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_BonusDetails] (
    B_ID int IDENTITY(1,1) PRIMARY KEY,
    B_UserId int NOT NULL,
    B_Type int NOT NULL,
    B_BonusCount int NOT NULL DEFAULT (0),
    B_Date datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_City] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Name nvarchar(50) NOT NULL,
    T_OrderId int NOT NULL DEFAULT (0),
    T_Py nvarchar(50) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_HotelCategory] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Name nvarchar(50) NOT NULL,
    T_OrderId int NOT NULL DEFAULT (0),
    T_Pic nvarchar(255) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_HotelBrand] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Name nvarchar(100) NOT NULL,
    T_OrderId int NOT NULL DEFAULT (0),
    T_Logo nvarchar(255) NOT NULL DEFAULT (''),
    T_RanNum nvarchar(50) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_LineCategory] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Pid int NOT NULL DEFAULT (0),
    T_Path nvarchar(255) NOT NULL DEFAULT (','),
    T_Name nvarchar(50) NOT NULL,
    T_OrderId int NOT NULL DEFAULT (0),
    T_Top int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_NewsCategory] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Pid int NOT NULL DEFAULT (0),
    T_Path nvarchar(255) NOT NULL DEFAULT (','),
    T_Name nvarchar(50) NOT NULL,
    T_OrderId int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_OtherCategory] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Name nvarchar(50) NOT NULL,
    T_OrderId int NOT NULL DEFAULT (0),
    T_Type int NOT NULL,
    T_Pid int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Template] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_Name nvarchar(50) NOT NULL,
    T_Folder nvarchar(50) NOT NULL,
    T_Default int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Favorites] (
    F_ID int IDENTITY(1,1) PRIMARY KEY,
    F_Adid int NOT NULL,
    F_UserId int NOT NULL,
    F_Type int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_FeedBack] (
    F_ID int IDENTITY(1,1) PRIMARY KEY,
    F_Type nvarchar(50) NOT NULL,
    F_Text nvarchar(max) NOT NULL,
    F_Contact nvarchar(100) NOT NULL,
    F_IP nvarchar(50) NOT NULL,
    F_Date datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_Help] (
    H_ID int IDENTITY(1,1) PRIMARY KEY,
    H_Title nvarchar(200) NOT NULL,
    H_CategoryId int NOT NULL,
    H_Url nvarchar(255) NOT NULL DEFAULT (''),
    H_Text nvarchar(max) NOT NULL DEFAULT (''),
    H_OrderId int NOT NULL DEFAULT (0),
    H_RanNum nvarchar(50) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_Hotel] (
    H_ID int IDENTITY(1,1) PRIMARY KEY,
    H_Name nvarchar(100) NOT NULL,
    H_CityId int NOT NULL,
    H_CategoryId int NOT NULL,
    H_BrandId int NOT NULL DEFAULT (0),
    H_BrandName nvarchar(100) NOT NULL DEFAULT (''),
    H_Text nvarchar(max) NOT NULL DEFAULT (''),
    H_OpeningDate nvarchar(50) NOT NULL DEFAULT (''),
    H_Add nvarchar(200) NOT NULL DEFAULT (''),
    H_Nid nvarchar(100) NOT NULL DEFAULT (''),
    H_Traffic nvarchar(max) NOT NULL DEFAULT (''),
    H_Environment nvarchar(max) NOT NULL DEFAULT (''),
    H_Distance nvarchar(max) NOT NULL DEFAULT (''),
    H_ContactWay nvarchar(200) NOT NULL DEFAULT (''),
    H_Prompt nvarchar(max) NOT NULL DEFAULT (''),
    H_SupportCards nvarchar(1000) NOT NULL DEFAULT (''),
    H_AdditionalServices nvarchar(max) NOT NULL DEFAULT (''),
    H_Restaurants int NOT NULL DEFAULT (0),
    H_Swimming int NOT NULL DEFAULT (0),
    H_Fitness int NOT NULL DEFAULT (0),
    H_Airbus int NOT NULL DEFAULT (0),
    H_Internet int NOT NULL DEFAULT (0),
    H_Parking int NOT NULL DEFAULT (0),
    H_ServicesProject nvarchar(1000) NOT NULL DEFAULT (''),
    H_CateringServices nvarchar(1000) NOT NULL DEFAULT (''),
    H_Entertainment nvarchar(1000) NOT NULL DEFAULT (''),
    H_Facility nvarchar(1000) NOT NULL DEFAULT (''),
    H_Tj int NOT NULL DEFAULT (0),
    H_RanNum nvarchar(50) NOT NULL DEFAULT (''),
    H_Video nvarchar(255) NOT NULL DEFAULT (''),
    H_OrderId int NOT NULL DEFAULT (0),
    H_PreviewPic nvarchar(255) NOT NULL DEFAULT (''),
    H_MinPrice int NULL DEFAULT (0),
    H_MaxPrice int NULL DEFAULT (0),
    H_MinBonus int NULL DEFAULT (0),
    H_MaxBonus int NULL DEFAULT (0),
    H_MinRackRate int NULL DEFAULT (0),
    H_MaxRackRate int NULL DEFAULT (0),
    H_Favorites int NOT NULL DEFAULT (0),
    H_Reviewss int NOT NULL DEFAULT (0),
    H_HaoPing int NOT NULL DEFAULT (0),
    H_ZhongPing int NOT NULL DEFAULT (0),
    H_ChaPing int NOT NULL DEFAULT (0),
    H_SalesStatistics int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Room] (
    R_ID int IDENTITY(1,1) PRIMARY KEY,
    R_HotelID int NOT NULL,
    R_Name nvarchar(100) NOT NULL,
    R_BedCategory nvarchar(50) NOT NULL DEFAULT (''),
    R_RackRate int NOT NULL DEFAULT (0),
    R_Price int NOT NULL DEFAULT (0),
    R_Friday int NOT NULL DEFAULT (0),
    R_Saturday int NOT NULL DEFAULT (0),
    R_Weekend int NOT NULL DEFAULT (0),
    R_SpecialPrice nvarchar(max) NOT NULL DEFAULT (''),
    R_Area int NOT NULL DEFAULT (0),
    R_Bonus int NOT NULL DEFAULT (0),
    R_Breakfast int NOT NULL DEFAULT (0),
    R_Internet int NOT NULL DEFAULT (0),
    R_Floor nvarchar(50) NOT NULL DEFAULT (''),
    R_Windows nvarchar(50) NOT NULL DEFAULT (''),
    R_Bathroom nvarchar(50) NOT NULL DEFAULT (''),
    R_AddBed int NOT NULL DEFAULT (0),
    R_OrderID int NOT NULL DEFAULT (0),
    R_SalesStatistics int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_HotelOrder] (
    O_ID int IDENTITY(1,1) PRIMARY KEY,
    O_Number nvarchar(30) NOT NULL DEFAULT (''),
    O_HotelID int NOT NULL,
    O_RoomID int NOT NULL,
    O_UserID int NOT NULL,
    O_StartDate datetime NOT NULL,
    O_StopDate datetime NOT NULL,
    O_Rooms int NOT NULL DEFAULT (1),
    O_ComeNames nvarchar(200) NOT NULL DEFAULT (''),
    O_Mobile nvarchar(20) NOT NULL DEFAULT (''),
    O_Email nvarchar(100) NOT NULL DEFAULT (''),
    O_Contact nvarchar(50) NOT NULL DEFAULT (''),
    O_Arrivelatetime datetime NOT NULL,
    O_Text nvarchar(max) NOT NULL DEFAULT (''),
    O_FeesCount int NOT NULL DEFAULT (0),
    O_BonusCount int NOT NULL DEFAULT (0),
    O_Mark int NOT NULL DEFAULT (0),
    O_CancelReason nvarchar(500) NOT NULL DEFAULT (''),
    O_R_Rating_0 int NOT NULL DEFAULT (0),
    O_R_Rating_1 int NOT NULL DEFAULT (0),
    O_R_Rating_2 int NOT NULL DEFAULT (0),
    O_R_Rating_3 int NOT NULL DEFAULT (0),
    O_R_Text nvarchar(max) NOT NULL DEFAULT (''),
    O_R_Impression nvarchar(500) NOT NULL DEFAULT (''),
    O_R_Date datetime NULL,
    O_R_Count int NOT NULL DEFAULT (0),
    O_R_Pics int NOT NULL DEFAULT (0),
    O_R_PicBonusCount int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_LineOrder] (
    O_ID int IDENTITY(1,1) PRIMARY KEY,
    O_Number nvarchar(30) NOT NULL DEFAULT (''),
    O_LineID int NOT NULL,
    O_UserId int NOT NULL,
    O_StartDate datetime NOT NULL,
    O_Adult int NOT NULL DEFAULT (0),
    O_Children int NOT NULL DEFAULT (0),
    O_Contact nvarchar(50) NOT NULL DEFAULT (''),
    O_Mobile nvarchar(20) NOT NULL DEFAULT (''),
    O_Email nvarchar(100) NOT NULL DEFAULT (''),
    O_Text nvarchar(max) NOT NULL DEFAULT (''),
    O_Visitor nvarchar(max) NOT NULL DEFAULT (''),
    O_FeesCount int NOT NULL DEFAULT (0),
    O_BonusCount int NOT NULL DEFAULT (0),
    O_Mark int NOT NULL DEFAULT (0),
    O_CancelReason nvarchar(500) NOT NULL DEFAULT (''),
    O_R_Rating_0 int NOT NULL DEFAULT (0),
    O_R_Rating_1 int NOT NULL DEFAULT (0),
    O_R_Rating_2 int NOT NULL DEFAULT (0),
    O_R_Rating_3 int NOT NULL DEFAULT (0),
    O_R_Text nvarchar(max) NOT NULL DEFAULT (''),
    O_R_Impression nvarchar(500) NOT NULL DEFAULT (''),
    O_R_Date datetime NULL,
    O_R_Count int NOT NULL DEFAULT (0),
    O_R_Pics int NOT NULL DEFAULT (0),
    O_R_PicBonusCount int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_SceneryOrder] (
    O_ID int IDENTITY(1,1) PRIMARY KEY,
    O_Number nvarchar(30) NOT NULL DEFAULT (''),
    O_SceneryID int NOT NULL,
    O_TicketsID int NOT NULL,
    O_UserID int NOT NULL,
    O_PlayDate datetime NOT NULL,
    O_Quantity int NOT NULL DEFAULT (1),
    O_Contact nvarchar(50) NOT NULL DEFAULT (''),
    O_Mobile nvarchar(20) NOT NULL DEFAULT (''),
    O_Email nvarchar(100) NOT NULL DEFAULT (''),
    O_FeesCount int NOT NULL DEFAULT (0),
    O_BonusCount int NOT NULL DEFAULT (0),
    O_Mark int NOT NULL DEFAULT (0),
    O_CancelReason nvarchar(500) NOT NULL DEFAULT (''),
    O_R_Rating_0 int NOT NULL DEFAULT (0),
    O_R_Rating_1 int NOT NULL DEFAULT (0),
    O_R_Rating_2 int NOT NULL DEFAULT (0),
    O_R_Rating_3 int NOT NULL DEFAULT (0),
    O_R_Text nvarchar(max) NOT NULL DEFAULT (''),
    O_R_Impression nvarchar(500) NOT NULL DEFAULT (''),
    O_R_Date datetime NULL,
    O_R_Count int NOT NULL DEFAULT (0),
    O_R_Pics int NOT NULL DEFAULT (0),
    O_R_PicBonusCount int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_HotelPic] (
    P_ID int IDENTITY(1,1) PRIMARY KEY,
    P_H_Id int NOT NULL,
    P_UserId int NOT NULL DEFAULT (1),
    P_O_Id int NOT NULL DEFAULT (0),
    P_Pic nvarchar(255) NOT NULL,
    P_Title nvarchar(200) NOT NULL DEFAULT (''),
    P_Mark int NOT NULL DEFAULT (0),
    P_OrderId int NOT NULL DEFAULT (0),
    P_Preview int NOT NULL DEFAULT (0),
    P_Default int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_LinePic] (
    P_ID int IDENTITY(1,1) PRIMARY KEY,
    P_L_Id int NOT NULL,
    P_UserId int NOT NULL DEFAULT (1),
    P_O_Id int NOT NULL DEFAULT (0),
    P_Pic nvarchar(255) NOT NULL,
    P_Title nvarchar(200) NOT NULL DEFAULT (''),
    P_Mark int NOT NULL DEFAULT (0),
    P_OrderId int NOT NULL DEFAULT (0),
    P_Preview int NOT NULL DEFAULT (0),
    P_Default int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_SceneryPic] (
    P_ID int IDENTITY(1,1) PRIMARY KEY,
    P_S_Id int NOT NULL,
    P_UserId int NOT NULL DEFAULT (1),
    P_O_Id int NOT NULL DEFAULT (0),
    P_Pic nvarchar(255) NOT NULL,
    P_Title nvarchar(200) NOT NULL DEFAULT (''),
    P_Mark int NOT NULL DEFAULT (0),
    P_OrderId int NOT NULL DEFAULT (0),
    P_Preview int NOT NULL DEFAULT (0),
    P_Default int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Line] (
    L_ID int IDENTITY(1,1) PRIMARY KEY,
    L_Name nvarchar(200) NOT NULL,
    L_CategoryId int NOT NULL,
    L_CategoryPath nvarchar(255) NOT NULL DEFAULT (''),
    L_TopicsId nvarchar(500) NOT NULL DEFAULT (''),
    L_Price int NOT NULL DEFAULT (0),
    L_ChildrenPrice int NOT NULL DEFAULT (0),
    L_StartDate nvarchar(1000) NOT NULL DEFAULT (''),
    L_SpecialPrice nvarchar(max) NOT NULL DEFAULT (''),
    L_Traffic nvarchar(200) NOT NULL DEFAULT (''),
    L_EarlyBird nvarchar(200) NOT NULL DEFAULT (''),
    L_TravelDays int NOT NULL DEFAULT (0),
    L_Text nvarchar(max) NOT NULL DEFAULT (''),
    L_SpecialServices nvarchar(max) NOT NULL DEFAULT (''),
    L_BookNotes nvarchar(max) NOT NULL DEFAULT (''),
    L_Reminder nvarchar(max) NOT NULL DEFAULT (''),
    L_FeeIncludes nvarchar(max) NOT NULL DEFAULT (''),
    L_FeeNoIncludes nvarchar(max) NOT NULL DEFAULT (''),
    L_OptionalActivities nvarchar(max) NOT NULL DEFAULT (''),
    L_Shop nvarchar(max) NOT NULL DEFAULT (''),
    L_TJ int NOT NULL DEFAULT (0),
    L_RanNum nvarchar(50) NOT NULL DEFAULT (''),
    L_Bonus int NOT NULL DEFAULT (0),
    L_ChildrenBonus int NOT NULL DEFAULT (0),
    L_RackRate int NOT NULL DEFAULT (0),
    L_OrderID int NOT NULL DEFAULT (0),
    L_PreviewPic nvarchar(255) NOT NULL DEFAULT (''),
    L_Favorites int NOT NULL DEFAULT (0),
    L_Reviewss int NOT NULL DEFAULT (0),
    L_HaoPing int NOT NULL DEFAULT (0),
    L_ZhongPing int NOT NULL DEFAULT (0),
    L_ChaPing int NOT NULL DEFAULT (0),
    L_SalesStatistics int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Scenery] (
    S_ID int IDENTITY(1,1) PRIMARY KEY,
    S_Name nvarchar(100) NOT NULL,
    S_Level int NOT NULL,
    S_Category nvarchar(500) NOT NULL DEFAULT (''),
    S_CityID int NOT NULL,
    S_Add nvarchar(200) NOT NULL DEFAULT (''),
    S_NID nvarchar(100) NOT NULL DEFAULT (''),
    S_FitCrowd nvarchar(500) NOT NULL DEFAULT (''),
    S_Text nvarchar(max) NOT NULL DEFAULT (''),
    S_TakeWay nvarchar(max) NOT NULL DEFAULT (''),
    S_Traffic nvarchar(max) NOT NULL DEFAULT (''),
    S_BuyNotes nvarchar(max) NOT NULL DEFAULT (''),
    S_Shop nvarchar(max) NOT NULL DEFAULT (''),
    S_Gourmet nvarchar(max) NOT NULL DEFAULT (''),
    S_Tj int NOT NULL DEFAULT (0),
    S_RanNum nvarchar(50) NOT NULL DEFAULT (''),
    S_Video nvarchar(255) NOT NULL DEFAULT (''),
    S_OrderId int NOT NULL DEFAULT (0),
    S_PreviewPic nvarchar(255) NOT NULL DEFAULT (''),
    S_MinPrice int NULL DEFAULT (0),
    S_MaxPrice int NULL DEFAULT (0),
    S_MinBonus int NULL DEFAULT (0),
    S_MaxBonus int NULL DEFAULT (0),
    S_MinDiscountPrice int NULL DEFAULT (0),
    S_MaxDiscountPrice int NULL DEFAULT (0),
    S_MinRackRate int NULL DEFAULT (0),
    S_MaxRackRate int NULL DEFAULT (0),
    S_Favorites int NOT NULL DEFAULT (0),
    S_Reviewss int NOT NULL DEFAULT (0),
    S_HaoPing int NOT NULL DEFAULT (0),
    S_ZhongPing int NOT NULL DEFAULT (0),
    S_ChaPing int NOT NULL DEFAULT (0),
    S_SalesStatistics int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Tickets] (
    T_ID int IDENTITY(1,1) PRIMARY KEY,
    T_SceneryID int NOT NULL,
    T_Name nvarchar(100) NOT NULL,
    T_RackRate int NOT NULL DEFAULT (0),
    T_Price int NOT NULL DEFAULT (0),
    T_DiscountPrice int NOT NULL DEFAULT (0),
    T_Bonus int NOT NULL DEFAULT (0),
    T_OrderId int NOT NULL DEFAULT (0),
    T_SalesStatistics int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_News] (
    N_ID int IDENTITY(1,1) PRIMARY KEY,
    N_Title nvarchar(200) NOT NULL,
    N_CategoryID int NOT NULL,
    N_CategoryPath nvarchar(255) NOT NULL DEFAULT (''),
    N_PreviewPic nvarchar(255) NOT NULL DEFAULT (''),
    N_Url nvarchar(255) NOT NULL DEFAULT (''),
    N_Text nvarchar(max) NOT NULL DEFAULT (''),
    N_Source nvarchar(100) NOT NULL DEFAULT (''),
    N_Author nvarchar(50) NOT NULL DEFAULT (''),
    N_OrderID int NOT NULL DEFAULT (0),
    N_Tj int NOT NULL DEFAULT (0),
    N_Top int NOT NULL DEFAULT (0),
    N_RanNum nvarchar(50) NOT NULL DEFAULT (''),
    N_Popularity int NOT NULL DEFAULT (0),
    N_AddDate datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_NewsReviews] (
    R_ID int IDENTITY(1,1) PRIMARY KEY,
    R_UserID int NOT NULL DEFAULT (1),
    R_NewsID int NOT NULL,
    R_Text nvarchar(max) NOT NULL,
    R_Ip nvarchar(50) NOT NULL DEFAULT (''),
    R_AddDate datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_Questions] (
    Q_ID int IDENTITY(1,1) PRIMARY KEY,
    Q_Adid int NOT NULL,
    Q_UserID int NOT NULL DEFAULT (1),
    Q_Questions nvarchar(1000) NOT NULL,
    Q_Type int NOT NULL DEFAULT (0),
    Q_Answers nvarchar(max) NOT NULL DEFAULT (''),
    Q_QDate datetime NOT NULL DEFAULT (getdate()),
    Q_ADate datetime NULL
)
GO

CREATE TABLE [BV_Message] (
    M_ID int IDENTITY(1,1) PRIMARY KEY,
    M_UserId int NOT NULL DEFAULT (1),
    M_Title nvarchar(200) NOT NULL,
    M_Text nvarchar(max) NOT NULL DEFAULT (''),
    M_OrderId int NOT NULL DEFAULT (0),
    M_View nvarchar(max) NOT NULL DEFAULT (','),
    M_Date datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_Link] (
    L_ID int IDENTITY(1,1) PRIMARY KEY,
    L_Name nvarchar(100) NOT NULL,
    L_Type int NOT NULL DEFAULT (0),
    L_Url nvarchar(255) NOT NULL DEFAULT (''),
    L_Logo nvarchar(255) NOT NULL DEFAULT (''),
    L_OrderId int NOT NULL DEFAULT (0),
    L_RanNum nvarchar(50) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_Label] (
    L_ID int IDENTITY(1,1) PRIMARY KEY,
    L_Name nvarchar(50) NOT NULL,
    L_Title nvarchar(200) NOT NULL DEFAULT ('')
)
GO

CREATE TABLE [BV_UpFile] (
    F_ID int IDENTITY(1,1) PRIMARY KEY,
    F_Name nvarchar(255) NOT NULL,
    F_IP nvarchar(50) NOT NULL DEFAULT (''),
    F_RanNum nvarchar(50) NOT NULL DEFAULT (''),
    F_Dy int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_User] (
    U_ID int IDENTITY(1,1) PRIMARY KEY,
    U_Name nvarchar(50) NOT NULL,
    U_Pass nvarchar(50) NOT NULL,
    U_Email nvarchar(100) NOT NULL DEFAULT (''),
    U_Mobile nvarchar(20) NOT NULL DEFAULT (''),
    U_RandCode nvarchar(50) NOT NULL DEFAULT (''),
    U_LastLoginIp nvarchar(50) NOT NULL DEFAULT (''),
    U_LastLoginDate datetime NULL,
    U_Mark int NOT NULL DEFAULT (0),
    U_RealName nvarchar(50) NOT NULL DEFAULT (''),
    U_Sex nvarchar(10) NOT NULL DEFAULT (''),
    U_Phone nvarchar(30) NOT NULL DEFAULT (''),
    U_CardId nvarchar(20) NOT NULL DEFAULT (''),
    U_Zip nvarchar(10) NOT NULL DEFAULT (''),
    U_Address nvarchar(200) NOT NULL DEFAULT (''),
    U_Working nvarchar(50) NOT NULL DEFAULT (''),
    U_EDU nvarchar(50) NOT NULL DEFAULT (''),
    U_ShouRu nvarchar(50) NOT NULL DEFAULT (''),
    U_Marry nvarchar(50) NOT NULL DEFAULT (''),
    U_YuanYin nvarchar(500) NOT NULL DEFAULT (''),
    U_TuJing nvarchar(500) NOT NULL DEFAULT (''),
    U_Face nvarchar(255) NOT NULL DEFAULT (''),
    U_Bonus int NOT NULL DEFAULT (0),
    U_Perfect int NOT NULL DEFAULT (0),
    U_DzUserId int NOT NULL DEFAULT (0)
)
GO

CREATE TABLE [BV_Withdraw] (
    W_ID int IDENTITY(1,1) PRIMARY KEY,
    W_UserId int NOT NULL,
    W_Money int NOT NULL DEFAULT (0),
    W_BankName nvarchar(50) NOT NULL DEFAULT (''),
    W_KardName nvarchar(50) NOT NULL DEFAULT (''),
    W_KardID nvarchar(30) NOT NULL DEFAULT (''),
    W_CardId nvarchar(20) NOT NULL DEFAULT (''),
    W_Mobile nvarchar(20) NOT NULL DEFAULT (''),
    W_Bak nvarchar(max) NOT NULL DEFAULT (''),
    W_Mark int NOT NULL DEFAULT (0),
    W_RejectReason nvarchar(500) NOT NULL DEFAULT (''),
    W_Date datetime NOT NULL DEFAULT (getdate())
)
GO

CREATE TABLE [BV_Sysset] (
    S_WebSet nvarchar(max) NOT NULL DEFAULT (''),
    S_RegSet nvarchar(max) NOT NULL DEFAULT (''),
    S_RegClose nvarchar(max) NOT NULL DEFAULT (''),
    S_WebContact nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelReviews nvarchar(max) NOT NULL DEFAULT (''),
    S_SceneryReviews nvarchar(max) NOT NULL DEFAULT (''),
    S_LineReviews nvarchar(max) NOT NULL DEFAULT (''),
    S_UpSet nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelSupportCards nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelServicesProject nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelCateringServices nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelEntertainment nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelFacility nvarchar(max) NOT NULL DEFAULT (''),
    S_BedCategory nvarchar(max) NOT NULL DEFAULT (''),
    S_RoomCategory nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelAdvance nvarchar(max) NOT NULL DEFAULT (''),
    S_HotelMaxBooking nvarchar(max) NOT NULL DEFAULT ('')
)
GO

CREATE PROCEDURE [BV_CommonPage]
    @Fieldstr nvarchar(4000),
    @tblName nvarchar(4000),
    @Where nvarchar(4000),
    @Orderby nvarchar(4000),
    @pageSize int,
    @page int,
    @Counts int
AS
SET NOCOUNT ON
IF @pageSize IS NULL OR @pageSize < 1 SET @pageSize = 10
IF @page IS NULL OR @page < 1 SET @page = 1
IF @Counts > 0 AND (@page - 1) * @pageSize >= @Counts SET @page = (@Counts + @pageSize - 1) / @pageSize
IF LTRIM(RTRIM(ISNULL(@Orderby, ''))) = '' SET @Orderby = 'ORDER BY (SELECT 0)'
DECLARE @w nvarchar(4000)
DECLARE @sql nvarchar(max)
SET @w = CASE WHEN LTRIM(RTRIM(ISNULL(@Where, ''))) = '' THEN '' ELSE ' WHERE (' + @Where + ')' END
SET @sql = 'SELECT * FROM (SELECT ROW_NUMBER() OVER (' + @Orderby + ') AS [__rn], ' + @Fieldstr
    + ' FROM ' + @tblName + @w + ') AS [__t] WHERE [__rn] BETWEEN '
    + CAST((@page - 1) * @pageSize + 1 AS nvarchar(20)) + ' AND '
    + CAST(@page * @pageSize AS nvarchar(20)) + ' ORDER BY [__rn]'
EXEC sp_executesql @sql
GO

INSERT INTO [BV_Sysset] (S_WebSet, S_RegSet, S_RegClose, S_WebContact, S_HotelReviews, S_SceneryReviews, S_LineReviews, S_UpSet, S_HotelSupportCards, S_HotelServicesProject, S_HotelCateringServices, S_HotelEntertainment, S_HotelFacility, S_BedCategory, S_RoomCategory, S_HotelAdvance, S_HotelMaxBooking)
VALUES (
    'BrisaVia§BrisaVia 旅游网§BrisaVia 旅游网：酒店、景点门票、旅游线路在线预订§酒店预订,景点门票,旅游线路,BrisaVia§北京§§images/logo.gif§http://127.0.0.1:8080/§§1§网站维护中，请稍后访问。§0§0§0§元§奖金§100§0§中国工商银行,中国建设银行,中国农业银行,中国银行,招商银行§0§0§0§§§§§§400§300§50|25',
    '1§0§1',
    '暂停注册，请稍后再来。',
    'service@example.com§400-000-0000§10000§中国北京市',
    '5§0§0§1§600§450§50|20§10§1000§16§12',
    '5§0§0§1§600§450§50|20§10§1000§16§12',
    '5§0§0§1§600§450§50|20§10§1000§16§12',
    '200§150§Sys/Images/watermark.png§3§10§10§90§0',
    'Visa,MasterCard,银联,美国运通,JCB',
    '叫醒服务,行李寄存,洗衣服务,外币兑换,票务服务',
    '中餐厅,西餐厅,咖啡厅,大堂吧,送餐服务',
    '健身房,游泳池,桑拿,KTV,棋牌室',
    '停车场,会议室,商务中心,电梯,无烟楼层',
    '大床,双床,单人床',
    '标准间,大床房,豪华间,套房',
    '90',
    '10'
)
GO

INSERT INTO [BV_Template] (T_Name, T_Folder, T_Default) VALUES ('默认模板', 'default', 1)
GO

INSERT INTO [BV_Label] (L_Name, L_Title) VALUES ('header', '页头：导航链接')
GO

INSERT INTO [BV_Admin] (A_UserName, A_UserPass, A_Permissions, A_LoginIP) VALUES ('admin', '7fef6171469e80d32c0559f88b377245', '', '')
GO

INSERT INTO [BV_User] (U_Name, U_Pass, U_Email, U_Mobile, U_RandCode, U_LastLoginIp, U_Mark, U_Bonus, U_Perfect, U_DzUserId) VALUES ('游客', '-', '', '', '', '', 0, 0, 0, 0)
GO
