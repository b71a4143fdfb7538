namespace SYTAREX.Services
{//class
    public static class UnitConverter
    {//class
        public static double Millimeters_Inches(double Millimeters) 
        {//method start
            // One millimetre is 1/25.4 inch, so 25.4 mm gives about 1.0 inch.
            return Millimeters * 0.0393700787;
        }//method end
    }//class end
}
