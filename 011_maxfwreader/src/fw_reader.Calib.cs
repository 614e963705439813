namespace max_fw_reader
{
    public partial class fw_reader
    {
        /// <summary>
        /// Copies the calibration area of the firmware image into CalibImage.
        /// </summary>
        private void CropArea()
        {
            System.Array.Copy(FlashImage, CALIB_START, CalibImage, 0, CALIB_MAX_SIZE);
        }
    }
}
